/*
 * Describes one dialog: a long ID, title and table strings, byte spacing values, read-only and
 * docking flags, and style and condition strings. It also holds a report definition whose parts
 * are read as strings through GetReportItemValue, keyed by ItemNameEnum.
 */
namespace CynoDor.Developer
{

    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public interface IGCFDialogInfo
    {

        #region Members

        public long ID { get; set; }
        public string Titel { get; set; }
        public string Tabelle { get; set; }
        public byte ZeilenAbstand { get; set; }
        /// <summary>
        /// Only a getter is declared, so this value can be read but not changed through the
        /// interface, unlike ZeilenAbstand beside it.
        /// </summary>
        public byte ZeilenAbstandOriginal { get; }
        public byte SpaltenAbstand { get; set; }
        public bool LfdNrUeberschrift { get; set; }
        public string Ueberschrift { get; set; }
        public bool NurLesen { get; set; }
        public bool HauptDialog { get; set; }
        public string Style { get; set; }
        /// <summary>
        /// DockingType is byte-backed, with Dock as 0 and NoDocked as 1, so a defaulted value of
        /// this type is Dock.
        /// </summary>
        public DockingType Docking { get; set; }
        public string Schluesselspalte { get; set; }
        public string Grafiktabelle { get; set; }
        public bool NoDialogOpenUpdate { get; set; }
        public string AutoStyleSpalte { get; set; }
        public bool HasReport { get; set; }
        public bool Deletable { get; set; }
        public int HelpID { get; set; }
        public long MinZoom { get; set; }
        public bool Sizable { get; set; }
        public bool UeberschriftImmer { get; set; }
        public string Condition { get; set; }
        public string Report { get; set; }

        #endregion

        #region Enumeration DockingType

        public enum DockingType : byte
        {
            Dock = 0,
            NoDocked = 1
        }

        #endregion

        #region Enumeration ItemName Numbers

        public enum ItemNameEnum : byte
        {
            template = 0,
            center = 1,
            dpi = 2,
            Values = 3
        }

        #endregion

        #region Methods

        /// <summary>
        /// Report items come back as strings, just as control function items do.
        /// </summary>
        public string GetReportItemValue(ItemNameEnum itemName);

        #endregion

    }
}
