using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using CynoDor.Contracts.Developer;
using CynoDor.Extensions;
using CynoDor.Project.Contracts.Attributes;
using CynoDor.Project.Contracts.Config;
using CynoDor.Project.Contracts.Config.Tables;
using CynoDor.Project.Contracts.DataTypes.Search;
using CynoDor.Project.Contracts.Entities;
using CynoDor.Project.Contracts.Enums;
using Xunit;

namespace CynoDor.Tests
{
    public class Part039_ProjectContractsTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p039_" + Guid.NewGuid().ToString("N"));

        public Part039_ProjectContractsTests() { Directory.CreateDirectory(_dir); }

        public void Dispose() { try { Directory.Delete(_dir, true); } catch { } }

        private static List<string> Changes(INotifyPropertyChanged item, Action change)
        {
            var names = new List<string>();
            item.PropertyChanged += (s, e) => names.Add(e.PropertyName);
            change();
            return names;
        }

        // Entities of every style: woven by Fody at build (Macro, DatabasePath), generated with cached args (Table, UserAppData),
        // hand-written (Group), search types on NotifyChanged (SearchColumn): each change notifies once, a repeat not at all.
        [Fact]
        public void Entities_NotifyOncePerChange()
        {
            var macro = new Macro();
            Assert.Equal(new[] { "IsAutoStart", "IsAutoEnde", "Name" }, Changes(macro, () => { macro.Name = "M1"; macro.Name = "M1"; }));
            var db = new DatabasePath();
            Assert.Equal(new[] { "Server", "ServerName" }, Changes(db, () => db.ServerName = "srv"));
            var table = new Table();
            var names = Changes(table, () => { table.Name = "Kanal_Styles"; table.Name = "Kanal_Styles"; });
            Assert.Equal(names.Distinct().Count(), names.Count);
            Assert.Contains("Name", names);
            Assert.Contains("IsStyleTable", names);
            var appData = new UserAppData();
            Assert.Equal(new[] { "Key" }, Changes(appData, () => appData.Key = "k"));
            var group = new Group();
            Assert.Equal(new[] { "DisplayName", "IsGlobal", "Name" }, Changes(group, () => group.Name = "G"));
            var column = new SearchColumn();
            Assert.Equal(new[] { "DataType", "DataTypeString" }, Changes(column, () => column.DataTypeString = "System.Int32"));
        }

        [Fact]
        public void SearchData_XmlRoundTrip()
        {
            var data = new SearchData { Name = "Suche Kanal" };
            var table = new SearchTable { Name = "Haltung", Filter = "Id > 0" };
            table.SearchColumns.Add(new SearchColumn { Name = "Datum", DataType = typeof(DateTime) });
            data.Tables.Add(table);

            var xml = data.Serialize();
            var back = SearchData.Deserialize(xml);

            Assert.Equal("Suche Kanal", back.Name);
            var column = back.Tables.Single().SearchColumns.Single();
            Assert.Equal("Haltung", back.Tables[0].Name);
            Assert.Equal(typeof(DateTime), column.DataType);
            Assert.Equal(SearchContolType.DatePickerCombo, column.SearchControl);
            Assert.Null(SearchData.Deserialize("kein xml"));
        }

        [Fact]
        public void ConfigTables_TypedRowsAndVersion()
        {
            var meta = new GmMetaGroup();
            var row = meta.NewRow();
            row.GroupName = "Kanal";
            row.Key = "AutoKey";
            meta.Rows.Add(row);
            Assert.Equal("AutoKey", ((GmMetaGroup.GmMetaGroupRow)meta.Rows[0]).Key);
            Assert.Equal("", ((GmMetaGroup.GmMetaGroupRow)meta.Rows[0]).Value);
            Assert.Throws<ArgumentException>(() => row.GroupName = new string('x', 51));

            var ds = new DataSet();
            Assert.Equal(0.0, ConfigVersion.GetVersion(ds, "Kanal"));
            var versions = ds.Tables.Add(ConfigVersion.Name);
            versions.Columns.Add(ConfigVersion.ColVersion, typeof(double));
            versions.Columns.Add(ConfigVersion.ColType, typeof(string));
            ConfigVersion.SetVersion(2.5, "Kanal", ds);
            ConfigVersion.SetVersion(3.1, "Kanal", ds);
            Assert.Equal(3.1, ConfigVersion.GetVersion(ds, "Kanal"));
            Assert.Equal(1, versions.Rows.Count);
            ConfigVersion.SetVersion(1.0, "Haltung", ds);
            Assert.Equal(3.1, ConfigVersion.GetVersion(ds, "Kanal"));
            Assert.Equal(ConfigVersion.Name, ConfigVersion.GetTabInfo().TableName);
        }

        // Entries with spaces around the ';' are read past to the wanted item.
        [Fact]
        public void ConfigInfo_ItemsPaddedWithSpaces()
        {
            var controls = new DataTable();
            controls.Columns.Add("Funktion", typeof(string));
            var control = new ConfigControlInfo(controls.Rows.Add("Dock=Fill ; Typ=1 ; Width=20"));
            Assert.Equal("20", control.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Width));
            var dialogs = new DataTable();
            dialogs.Columns.Add("Report", typeof(string));
            var dialog = new ConfigDialogInfo(dialogs.Rows.Add("Dpi=300 ; Values=1 ; Template=a.rpt"));
            Assert.Equal("a.rpt", dialog.GetReportItemValue(IGcfDialogInfo.ReportItemType.Template));
        }

        // A version table of the older schema, without a Type column, takes its first version.
        [Fact]
        public void ConfigVersion_SetOnTableWithoutType()
        {
            var ds = new DataSet();
            ds.Tables.Add(ConfigVersion.Name).Columns.Add(ConfigVersion.ColVersion, typeof(double));
            ConfigVersion.SetVersion(2.5, "Kanal", ds);
            Assert.Equal(2.5, ConfigVersion.GetVersion(ds, "Kanal"));
        }

        // A setting kept in MetaData reaches the stored string, beside the settings already there.
        [Fact]
        public void DatabasePath_SettingStoredInMetaData()
        {
            var db = new DatabasePath { MetaData = "Direct=True" };
            db.Port = 5433;
            var stored = new DatabasePath { MetaData = db.MetaData };
            Assert.Equal(5433, stored.Port);
            Assert.True(stored.Direct);
        }

        // A file path with only a local folder finds the file there.
        [Fact]
        public void FilePath_LocalFolderOnly()
        {
            File.WriteAllText(Path.Combine(_dir, "a.mbx"), "");
            Assert.Equal(Path.Combine(_dir, "a.mbx"), new FilePath { LocalPath = _dir }.GetFullName("a.mbx"));
        }

        [Fact]
        public void AppSettings_LoadSaveCurrentConfig()
        {
            var file = Path.Combine(_dir, "CynoDor.Config.xml");
            var settings = AppSettings.LoadFromFile(file);
            Assert.Null(settings.CurrentConfig("Standard", false));

            var config = settings.CurrentConfig("Standard", true);
            Assert.True(File.Exists(file));
            Assert.Equal("CynoDor64_Management", config.Database);
            Assert.EndsWith(@"\CynoDor", config.Server);

            config.IntegratedSecurity = false;
            config.SqlUserName = "sa";
            config.SqlUserPassword = "geheim";
            settings.SaveCurrentConfig();
            Assert.DoesNotContain("geheim", File.ReadAllText(file));

            var reloaded = AppSettings.LoadFromFile(file).CurrentConfig("Projekt", false);
            Assert.Equal("Projekt", reloaded.Name);
            Assert.False(reloaded.IntegratedSecurity);
            Assert.Equal("sa", reloaded.SqlUserName);
            Assert.Equal("geheim", reloaded.SqlUserPassword);

            // a value XmlSerializer cannot write (half of an emoji; control characters it writes as &#x1;)
            // leaves the file as it was and raises no HasSaved
            var saved = File.ReadAllText(file);
            var hasSaved = false;
            settings.HasSaved += (s, e) => hasSaved = true;
            settings.UpdateStage = "\uD83D";
            settings.Save();
            Assert.Equal(saved, File.ReadAllText(file));
            Assert.False(hasSaved);

            // an empty or malformed file loads as empty settings
            File.WriteAllText(file, "<AppSettings>");
            Assert.Empty(AppSettings.LoadFromFile(file).ManagementConfigurations);
        }

        [Fact]
        public void UserSettings_IniRoundTrip()
        {
            var file = Path.Combine(_dir, "CynoDor64.ini");
            var settings = new UserSettings(file);
            settings.LastUser = "meier";
            settings.DebugType = DebugType.File;
            settings.CynoDorManagement = "Projekt";
            settings.GroupSwitcherState = WindowStateKey.Docked;
            settings.SetMiVersion(1700, new Version(17, 1));

            var again = new UserSettings(file);
            Assert.Equal("meier", again.LastUser);
            Assert.Equal(DebugType.File, again.DebugType);
            Assert.Equal("Standard", again.CynoDorManagement);
            again.UseMultiCynoDorManagement = true;
            Assert.Equal("Projekt", again.CynoDorManagement);
            Assert.Equal(WindowStateKey.Docked, again.GroupSwitcherState);
            Assert.Equal(new Version(17, 1), again.GetMiVersion(1700));
            Assert.Equal(new Version(16, 0), again.GetMiVersion(1600));
            Assert.Contains("LastUser=meier", File.ReadAllLines(file));
            // Set before its first read: None replaces the stored File.
            new UserSettings(file).DebugType = DebugType.None;
            Assert.Equal(DebugType.None, new UserSettings(file).DebugType);
        }

        [Fact]
        public void MetaDataKeys_AttributesRead()
        {
            var noSync = TableMetaDataKey.NoSync.GetEnumAttribute<MetaDataAttribute>();
            Assert.Equal(nameof(Boolean), noSync.DataType);
            Assert.Equal(new[] { "True", "False" }, noSync.Values);
            Assert.Equal("Ausschnitt Export/Import", noSync.SubLabel);
            Assert.True(GroupMetaDataKey.MapSetting.GetEnumAttribute<MetaDataAttribute>().Hide);
            Assert.False(DatabasePathMetaDataKey.Schema.GetEnumAttribute<MetaDataAttribute>().ShowInUi);

            var table = typeof(TableMetaDataKey).GetCustomAttribute<MetaDataEnumAttribute>();
            Assert.Equal(MetaDataTable.Table, table.MetaDataTable);
            Assert.Equal(nameof(TableMetaData), table.Description);
            Assert.Equal("≠", ComparisonType.NotEquals.GetEnumAttribute<ToolTipAttribute>().Description);
        }

        // --- DateDifferential (018_CynoDor/src/DateDifferential.cs) ---

        [Theory]
        [InlineData(DateDifferential.DateDifferentialType.Ascending)]
        [InlineData(DateDifferential.DateDifferentialType.Descending)]
        public void DateDifferential_CreateDifferentialGivesTheTypeAskedFor(DateDifferential.DateDifferentialType type)
        {
            var diff = DateDifferential.CreateDifferential(0, 0, 0, 1, 0, 0, 2, 0, 0, 0, 0, type, DateDifferential.DetailType.Days, new DateTime(2020, 3, 10));
            Assert.Equal(type, diff.Type);
            Assert.Equal(new int?[] { 1, 2 }, new[] { diff.Years, diff.Days });
        }
    }
}
