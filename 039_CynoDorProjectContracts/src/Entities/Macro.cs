using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using CynoDor.Project.Contracts.Constants;
using CynoDor.Project.Contracts.DataTypes.Search;
using CynoDor.Project.Contracts.Enums;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [GeneratedCode("EF.Reverse.POCO.Generator","2.37.4.0")]
    public partial class Macro: INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        public Guid Id { get; set; } = Guid.NewGuid();
        public Guid? FilePathId { get; set; } // FK_Macro_FilePath
        public Guid? TableRelationId { get; set; } // FK_Macro_TableRelation
        public string Name { get; set; } // Name (length: 255)
        public string Text { get; set; } // Text
        public int? Sort { get; set; } // Sortierung
        public string Menu { get; set; } // Menüeintrag (length: 2048)
        public string ButtonPad { get; set; } // Buttonleiste (length: 2048)
        public string Icon { get; set; } // Symbol (length: 2048)
        public int? Type { get; set; } // Art
        public string ParentRibbonControl { get; set; } // Name des Registerblatts (length: 510)
        public string IconSource { get; set; } // Symbolquelle (length: 2048)
        public string SmallIcon { get; set; } // Kleines Symbol (length: 2048)
        public string LargeIcon { get; set; } // Großes Symbol (length: 2048)
        public string IconSize { get; set; } // Symbolgröße (length: 512)
        public string CreatedBy { get; private set; } // Created By (length: 256)
        public DateTime? CreatedDate { get; private set; } // Created On
        public string ChangedBy { get; private set; } // Changed By (length: 256)
        public DateTime? ChangedDate { get; private set; } // Changed On
        public virtual ICollection<Group> Groups { get; } = new List<Group>();
        public virtual ICollection<MacroUser> MacroUsers { get; } = new List<MacroUser>();
        public virtual ICollection<MacroUserGroup> MacroUserGroups { get; } = new List<MacroUserGroup>();
        public virtual FilePath FilePath { get; set; } // FK_Macro_FilePath
        public virtual TableRelation TableRelation { get; set; } // FK_Macro_TableRelation. Can be null.

        public override string ToString() { return Name; }

        #region Special Fields

        [NotMapped]
        public bool IsReadOnly { get; set; }

        [NotMapped]
        public virtual AccessRightType AccessRight { get; set; }

        [NotMapped]
        public bool IsAutoStart => Name.IsEqual("AutoStart");

        [NotMapped]
        public bool IsAutoEnde => Name.IsEqual("AutoEnde");

        [NotMapped]
        public bool IsFileMacro => FilePathId != null;

        [NotMapped]
        public string FileName => IsFileMacro ? FilePath.GetFullName(Text) : "";

        [NotMapped]
        public bool IsValidTextFileExtension => Constants.Constants.MacroFileExtensions.ContainsIC(new FileInfo(FileName).Extension);

        [NotMapped]
        public int SortGui => Sort ?? 999;

        [NotMapped]
        public MacroType MacroType { get => (MacroType)(Type ?? 0); set { if (MacroType == value) return; Type = (int)value; } }

        [NotMapped]
        public string TextContent
        {
            get
            {
                if (!IsFileMacro)
                    return Text;

                if (FileName.IsEmpty())
                    return "";

                if (!IsValidTextFileExtension)
                    return FileName;

                try
                {
                    return File.ReadAllText(FileName, Encoding.GetEncoding(1252));
                }
                catch (Exception e)
                {
                    throw new FileNotFoundException("Die verknüpfte Datei " + FileName.Highlight() + " konnte nicht gelesen werden.", "Fehler", e);
                }
            }

            set
            {
                if (string.Equals(TextContent, value, StringComparison.Ordinal))
                    return;

                if (!IsFileMacro)
                {
                    Text = value;
                }
                else if (IsValidTextFileExtension)
                {
                    File.WriteAllText(FileName, value, Encoding.GetEncoding(1252));
                }
            }
        }

        public SearchData Search => MacroType == MacroType.Search 
                                    && TableRelation != null 
                                    && !Text.IsEmpty()
            ? SearchData.Deserialize(Text)
            : null;

        #endregion

        #region Static Methods

        public static string GetNewDefaultName(MacroType type)
        {
            switch (type)
            {
                case MacroType.Macro:
                    return "Neues Makro";

                case MacroType.NamedView:
                    return "Neue Ansicht";

                case MacroType.Theme:
                    return "Neues Thema";

                case MacroType.Style:
                    return "Neue Darstellung";

                case MacroType.WindowSet:
                    return "Neues Fenster-Set";

                case MacroType.Search:
                    return "Neue Suche";
            

                default:
                    Globals.Info.Protocol.Write(new NotImplementedException($"Für den Makrotyp {type} wurde kein {nameof(GetNewDefaultName)} implementiert."));
                    return "Neues Makro";
            }
        }

        #endregion

        public AccessRightType GetPermission(User user)
        {
            var managerPermission = MacroUsers.Where(mu => mu.UserId == user.Id).Select(mu => mu.Permission).Max();
            var memberPermission = MacroUserGroups.Where(mu => mu.UserGroup.Users.Any(u => u.Id == user.Id)).Select(mu => mu.Permission).Max();
            var permission = (new[] { managerPermission, memberPermission }).Max();
            return permission;
        }
    }
}
