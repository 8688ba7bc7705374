/*
 * Describes one dialog control as a property bag: long identifiers that tie it to a dialog and a
 * parent control, byte-sized layout values, display and column strings, and int sort and trigger
 * keys. Settings that have no property of their own are read and written as strings through
 * GetFunktionItemValue and SetFunktionItemValue, addressed by itemNameEnum.
 * IGCFInfo.GetControlInfos returns these objects, and IKarteiBL events hand them to their
 * handlers, so handlers always work with this shape.
 */
namespace CynoDor.Developer
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public interface IGCFControlInfo
    {
        #region General Members

        /// <summary>
        /// DialogID has the same long type as IGCFDialogInfo.ID, and ParentControlID the same type
        /// as ID, so these links can be compared without conversion.
        /// </summary>
        public long ID { get; set; }
        public long DialogID { get; set; }
        public long ParentControlID { get; set; }
        /// <summary>
        /// Byte layout values hold only 0 to 255; an unchecked cast of a larger int wraps, so 300
        /// becomes 44.
        /// </summary>
        public byte Zeile { get; set; }
        public byte Spalte { get; set; }
        public string Text1 { get; set; }
        public byte Breite1 { get; set; }
        public bool Oben1 { get; set; }
        /// <summary>
        /// Its string type matches the dbSpalte parameter of the ByDBSpalte methods in IKarteiBL,
        /// and Trigger's int matches their trigger parameter.
        /// </summary>
        public string DBSpalte { get; set; }
        public byte Hoehe { get; set; }
        public byte Breite { get; set; }
        public string Text2 { get; set; }
        public byte Breite2 { get; set; }
        public string Typ { get; set; }
        public bool Zugriff { get; set; }
        public string Style { get; set; }
        public string Format { get; set; }
        public int Sortierung { get; set; }
        public int Trigger { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Every item value travels as a string, so callers must parse numeric or boolean items
        /// themselves.
        /// </summary>
        public string GetFunktionItemValue(itemNameEnum itemName);

        public void SetFunktionItemValue(itemNameEnum itemName, string value);

        #endregion

        #region Enumeration ItemName Numbers

        /// <summary>
        /// The numbers are explicit and not contiguous: 12 is unused, and after 43 the values
        /// resume at 98. A new member must not reuse a number already taken, because an enum member
        /// is identified by its number.
        /// </summary>
        public enum itemNameEnum : byte
        {
            HideNew = 0,
            HideDelete = 1,
            LinkID = 2,
            DialogID = 3,
            ListID = 4,
            Table = 5,
            Value = 6,
            Typ = 7,
            Width = 8,
            Path = 9,
            PictureControl = 10,
            PictureColumn = 11,
            PictureIndex = 13,
            Dock = 14,
            DialogBoxID = 15,
            ShowCancel = 16,
            ExpandLevel = 17,
            AlwaysNew = 18,
            OnlyRead = 19,
            NoEdit = 20,
            Order = 21,
            ObjectLink = 22,
            KeyCol = 23,
            Fkt = 24,
            FktTab = 25,
            DefaultValue = 26,
            AutoApply = 27,
            CancelCriteria = 28,
            Values = 29,
            CancelCol = 30,
            TypCol = 31,
            Columns = 32,
            File = 33,
            FktCondition = 34,
            OrderBy = 35,
            DropTableID = 36,
            DoubleClickAction = 37,
            Filter = 38,
            NegativeStyle = 39,
            RadioGroup = 40,
            Default = 41,
            SelectOnRowChange = 42,
            RefreshParent = 43,

            Command = 98,
            SpecialAction = 99,
            SpecialLink = 100
        }

        #endregion
    }
}
