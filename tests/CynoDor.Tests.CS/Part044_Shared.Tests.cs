using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CynoDor.Contracts;
using CynoDor.Shared.Error;
using CynoDor.Shared.Error.Base;
using CynoDor.Shared.Error.Views;
using CynoDor.Shared.Extensions;
using CynoDor.Shared.Tools;
using Message = CynoDor.Shared.Error.Message;
using Xunit;

namespace CynoDor.Tests
{
    [Collection("WinForms")]
    public class Part044_SharedTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p044_" + Guid.NewGuid().ToString("N"));

        public Part044_SharedTests() { Directory.CreateDirectory(_dir); }

        public void Dispose() { try { Directory.Delete(_dir, true); } catch { } }

        private string F(string name) => Path.Combine(_dir, name);

        private enum Section { Allgemein }
        private enum Key { DebugType }

        private class AppInfo : IAppInfo
        {
            public string AppName => "TestApp";
            public string AppVersion => "1.0";
            public string LogPath { get; set; }
            public string ComputerName => "PC1";
            public string UserName => "user1";
            public string SessionId => "S1";
        }

        [Fact]
        public void IniFile_RoundTripAndDefaults()
        {
            var ini = new IniFile(F(@"sub/CynoDor.ini"));
            Assert.Equal("def", ini.GetString("Allgemein", "CynoDorDir", "def"));   // no file yet
            Assert.Equal(7, ini.GetInteger("Allgemein", "DebugType", 7));

            ini.WriteString("Allgemein", "CynoDorDir", @"C:\CynoDor");
            ini.WriteInteger("Allgemein", "DebugType", 2);
            ini.WriteBoolean("GroupSwitcher", "Visible", true);
            ini.WriteString("allgemein", "cynodordir", @"D:\CynoDor");             // same key, other case: value replaced

            var again = new IniFile(F(@"sub/CynoDor.ini"));
            Assert.Equal(@"D:\CynoDor", again.GetString("Allgemein", "CynoDorDir", ""));
            Assert.Equal(2, again.GetInteger(Section.Allgemein, Key.DebugType, 0));  // enum section/key as their names
            Assert.True(again.GetBoolean("GroupSwitcher", "Visible", false));
            Assert.Equal("x", again.GetString("Allgemein", "Missing", "x"));
            Assert.Equal("", again.GetString("Missing", "CynoDorDir"));
            Assert.Equal(new[] { "[Allgemein]", @"CynoDorDir=D:\CynoDor", "DebugType=2", "[GroupSwitcher]", "Visible=True" },
                File.ReadAllLines(F(@"sub/CynoDor.ini")));
        }

        [Fact]
        public void IniFile_UnreadableNumberGivesDefault()
        {
            File.WriteAllText(F("a.ini"), "[A]\nN = abc\nB = 0\n");
            var ini = new IniFile(F("a.ini"));
            Assert.Equal(5, ini.GetInteger("A", "N", 5));
            Assert.False(ini.GetBoolean("A", "B", true));
            Assert.True(ini.GetBoolean("A", "N", true));
        }

        [Fact]
        public void Zip_CheckPasswordAndStreamOfAFolder()
        {
            Directory.CreateDirectory(F("dir"));
            File.WriteAllText(F("dir/a.txt"), "Hallo");
            var files = new Zip.Entry4ZipCollection();
            files.AddDirectory(F("dir"), "dir");                                   // the folder entry comes first
            Zip.Create(files, F("d.zip"), "geheim", true);
            Assert.True(Zip.CheckPassword(F("d.zip"), "geheim"));
            Assert.False(Zip.CheckPassword(F("d.zip"), "falsch"));
            using (var ms = Zip.ExtractAsStream(F("d.zip"), "dir/a.txt", "geheim"))
                Assert.Equal("Hallo", new StreamReader(ms).ReadToEnd());

            // A root given with its closing separator: the folder keeps its name below the root.
            Zip.CreateDirectory(new DirectoryInfo(F("dir")), new DirectoryInfo(_dir + Path.DirectorySeparatorChar), F("r.zip"), true);
            Assert.True(Zip.IsFileExistingInZip(F("r.zip"), "dir/a.txt"));
        }

        [Fact]
        public void Zip_CreateWithPasswordAndExtract()
        {
            File.WriteAllText(F("a.txt"), "Hallo");
            var files = new Zip.Entry4ZipCollection();
            files.AddFile(F("a.txt"), "");
            files.AddFile(F("missing.txt"), "");
            var failed = Zip.Create(files, F("t.zip"), "geheim", true);
            Assert.Equal(new[] { F("missing.txt") }, failed.Keys);                 // the missing file is reported
            Assert.Equal(new[] { "a.txt" }, Zip.GetAllFilenames(F("t.zip")));
            Assert.True(Zip.UsesEncryption(F("t.zip")));
            Assert.True(Zip.CheckPassword(F("t.zip"), "geheim"));
            Assert.False(Zip.CheckPassword(F("t.zip"), "falsch"));
            using (var ms = Zip.ExtractAsStream(F("t.zip"), "A.TXT", "geheim"))
                Assert.Equal("Hallo", System.Text.Encoding.UTF8.GetString(ms.ToArray()));

            Directory.CreateDirectory(F("sub"));
            File.WriteAllText(F("sub/b.txt"), "x");
            Zip.Create(new List<string> { F("a.txt"), F("sub/b.txt") }, _dir, F("list.zip"), true);
            Assert.Equal(new[] { "a.txt", "sub/b.txt" }, Zip.GetAllFilenames(F("list.zip")));   // paths below the root

            Zip.Create(new List<FileInfo> { new FileInfo(F("a.txt")) }, F("plain.zip"), true);
            Zip.Extract(F("plain.zip"), F("out"));
            Assert.Equal("Hallo", File.ReadAllText(F("out/a.txt")));
        }

        [Fact]
        public void Xlsx_LoadDatesAndNumberFormats()
        {
            var table = new DataTable("Daten");
            table.Columns.Add("Betrag", typeof(double)).ExtendedProperties["Pattern"] = "#,##0.00";
            table.Columns.Add("Datum", typeof(DateTime));
            table.Rows.Add(1234.5, new DateTime(2024, 5, 17));
            Assert.True(Xlsx.SaveAsXlsx(F("t.xlsx"), table, true, false));

            // the sheet holds the date as a number; the table's DateTime column gets the date
            Assert.Equal(new DateTime(2024, 5, 17), Xlsx.LoadFromXlsx(F("t.xlsx"), table.Clone(), false).Rows[0]["Datum"]);
            // #,##0.00 (built-in format 4) is no date format
            Assert.Equal(typeof(string), Xlsx.LoadFromXlsx(F("t.xlsx"), null, false).Columns[0].DataType);
        }

        [Fact]
        public void Xlsx_SaveAndLoadDataTable()
        {
            var table = new DataTable("Daten");
            table.Columns.Add("Id", typeof(int));
            table.Columns.Add("Name", typeof(string));
            table.Rows.Add(1, "Eins");
            table.Rows.Add(2, "Zwei");

            Assert.True(Xlsx.SaveAsXlsx(F("d.xlsx"), table));
            Assert.False(Xlsx.SaveAsXlsx(F("d.xlsx"), table, Xlsx.WritingType.DoNotOverwrite));

            using (var package = new OfficeOpenXml.ExcelPackage(new FileInfo(F("d.xlsx"))))
            {
                var sheet = package.Workbook.Worksheets["Daten"];
                Assert.Equal("Id", sheet.Cells["A1"].Text);
                Assert.Equal("Zwei", sheet.Cells["B3"].Text);
                Assert.Equal(2d, Convert.ToDouble(sheet.Cells["A3"].Value));
            }

            var read = Xlsx.LoadFromXlsx(F("d.xlsx"), table.Clone());
            Assert.Equal(2, read.Rows.Count);
            Assert.Equal(2, read.Rows[1]["Id"]);
            Assert.Equal("Zwei", read.Rows[1]["Name"]);
        }

        [Fact]
        public void Xlsx_TablesWithoutNameOrWithTheSameNameGetTheirOwnSheets()
        {
            var table = new DataTable();
            table.Columns.Add("Id", typeof(int));
            table.Rows.Add(1);
            Assert.True(Xlsx.SaveAsXlsx(F("s.xlsx"), table, Xlsx.WritingType.Append));
            Assert.True(Xlsx.SaveAsXlsx(F("s.xlsx"), table, Xlsx.WritingType.Append));
            table.TableName = new string('K', 31);                                 // the longest sheet name
            Assert.True(Xlsx.SaveAsXlsx(F("s.xlsx"), table, Xlsx.WritingType.Append));
            Assert.True(Xlsx.SaveAsXlsx(F("s.xlsx"), table, Xlsx.WritingType.Append));
            using (var package = new OfficeOpenXml.ExcelPackage(new FileInfo(F("s.xlsx"))))
                Assert.Equal(new[] { "Sheet", "Sheet (2)", table.TableName, new string('K', 27) + " (2)" }, package.Workbook.Worksheets.Select(w => w.Name));
        }

        [Fact]
        public void InOut_FileTools()
        {
            Assert.True(InOut.CreateDirectory(F("neu/unter")));
            Assert.False(InOut.CreateDirectory(""));
            File.WriteAllText(F("a.txt"), "x");
            InOut.MoveFile(F("a.txt"), F("neu/b.txt"));
            Assert.False(File.Exists(F("a.txt")));
            Assert.True(File.Exists(F("neu/b.txt")));
            Assert.Equal(InOut.FileTypeProps.Type.File, InOut.GetFileType(F("neu/b.txt")).Typ);
            Assert.Equal(InOut.FileTypeProps.Type.Directory, InOut.GetFileType(F("neu")).Typ);
            Assert.True(InOut.FileDelete(F("neu/b.txt")));
            Assert.False(InOut.FileDelete(F("neu/b.txt")));
            File.WriteAllText(F("r.txt"), "");
            Assert.Equal(F("r (1).txt"), InOut.GetNextFreeFilename(F("r"), "txt", false));
        }

        [Fact]
        public void InOut_StaleLockFileAndRelativePath()
        {
            File.WriteAllText(F("app.lock"), "left by a crashed run");
            using (var mode = new InOut.ExclusiveMode())
                Assert.True(mode.Lock(F("app.lock"), "gesperrt"));

            Assert.Equal(@"Maps\a.tab", InOut.GetRelativePath(@"C:\Data\Maps\a.tab", @"C:\Data"));
            Assert.Equal(@"C:\Data2\a.tab", InOut.GetRelativePath(@"C:\Data2\a.tab", @"C:\Data"));   // a sibling folder
            Assert.Equal(@"C:\Data", InOut.GetRelativePath(@"C:\Data", @"C:\Data"));
        }

        [Theory]
        [InlineData(1024L, "1024 B")]
        [InlineData(1536L, "1 KB")]
        [InlineData(5L * 1024 * 1024 * 1024, "5 GB")]
        public void FileInfo_ToSizeText(long size, string text)
        {
            Assert.Equal(text, size.ToSizeText());
        }

        [Fact]
        public void Protocol_WritesLogFile()
        {
            var app = new AppInfo { LogPath = F("logs") };
            Exception ex;
            try { throw new InvalidOperationException("außen", new ArgumentException("innen")); } catch (Exception e) { ex = e; }
            var protocol = new Protocol(app);
            protocol.Write(ex);
            protocol.Write(ex);

            string file = Path.Combine(F("logs"), "log", "CynoDor.Debug.dat");
            var lines = File.ReadAllLines(file, System.Text.Encoding.GetEncoding(1252));
            Assert.Equal("Datum;Uhrzeit;Client;Session;Username;Anwendung;Quelldatei;Funktion;Fehlerart;Meldung;Stacktrace", lines[0]);
            Assert.Equal(3, lines.Length);
            Assert.Contains(";PC1;S1;user1;TestApp;", lines[1]);
            Assert.Contains("System.InvalidOperationException;außen -> innen", lines[1]);
        }

        [Fact]
        public void Message_OpensTheErrorDialog()
        {
            var app = new AppInfo { LogPath = F("logs") };
            Exception ex;
            try { throw new InvalidOperationException("Tabelle fehlt"); } catch (Exception e) { ex = e; }
            Form shown = null;
            string details = null;
            Part029_CynoDorTests.OnUiThread(() => Part029_CynoDorTests.WhileModal<Form>(() => new Message(app).Show(ex, IntPtr.Zero), f =>
            {
                shown = f;
                details = f.Controls.Find("TbDetails", true).FirstOrDefault()?.Text;
            }));
            Assert.IsAssignableFrom<WarningView>(shown);   // not the plain fallback box
            Assert.Equal("TestApp", shown.Text);
            Assert.Contains(nameof(Message_OpensTheErrorDialog), details);
        }

        [Fact]
        public void Info_MessageText()
        {
            var info = new Info(new Exception("oben", new Exception("mitte", new Exception("unten"))));
            Assert.StartsWith("oben -> unten" + Environment.NewLine + "(System.Exception)" + Environment.NewLine, info.GetMessage(Info.StackDetail.Full));
            Assert.Equal("oben" + Environment.NewLine, info.GetMessage(Info.StackDetail.None));
            Assert.Equal("unten", Info.GetBaseException(info.Exception).Message);
        }

        [Fact]
        public void Debug_WritesDebugFile()
        {
            var app = new AppInfo { LogPath = F("dbg") };
            var debug = new Debug(app, "Start");
            debug.Write("Zweite", "Kategorie");

            var lines = File.ReadAllLines(debug.ProtocolFile);
            Assert.Equal(Path.Combine(F("dbg"), "Debug.txt"), debug.ProtocolFile);
            Assert.Equal("Date;Time;Client;Username;Instance;Category;Message", lines[0]);
            Assert.EndsWith(";" + debug.InstanceID + ";;Start", lines[1]);
            Assert.EndsWith(";" + debug.InstanceID + ";Kategorie;Zweite", lines[2]);
        }

        [Fact]
        public void Security_EncryptDecryptRoundTrip()
        {
            string enc = Security.Encrypt("Passwort", "schluessel");
            Assert.NotEqual("Passwort", enc);
            Assert.Equal("Passwort", Security.Decrypt(enc, "schluessel"));
        }

        [Fact]
        public void Regexp_IsInteger()
        {
            Assert.True(Regexp.IsInteger("-12"));
            Assert.False(Regexp.IsInteger("-"));
            Assert.False(Regexp.IsInteger("1-2"));
        }
    }
}
