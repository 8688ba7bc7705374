/*
 * Holds link records that pair a Tab1/Link1 value with a Tab2/Link2 value, plus connection text,
 * link type, group id and application name. The constructor fixes the columns, and the typed-row
 * overrides make each row a GmLinkRow. The two clear methods split rows on whether GroupId has
 * non-blank text, and Max aggregates one column.
 */
using CynoDor.Extensions;
using System;
using System.Data;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class GmLink : DataTable
    {
        public const string Name = "gmLink";

        public const string ColId = "Id";
        public const string ColTab1 = "Tab1";
        public const string ColLink1 = "Link1";
        public const string ColTab2 = "Tab2";
        public const string ColLink2 = "Link2";
        public const string ColVerbindung = "Verbindung";
        /// <summary>
        /// These names are private, so outside code reaches these three columns through the row
        /// properties or by literal name; the nested row class can still use them.
        /// </summary>
        private const string ColLinktyp = "LinkTyp";
        private const string ColGroupId = "GroupId";
        private const string ColApplicationName = "ApplicationName";

        public GmLink() : base()
        {
            TableName = Name;

            Columns.Add(new DataColumn(ColId, typeof(int)));
            // Assigning a string longer than MaxLength to these columns throws ArgumentException
            // rather than truncating it.
            Columns.Add(new DataColumn(ColTab1, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColLink1, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColTab2, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColLink2, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColVerbindung, typeof(string)) { MaxLength = 50 });

            Columns.Add(new DataColumn(ColLinktyp, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColGroupId, typeof(string)) { MaxLength = 40 });
            Columns.Add(new DataColumn(ColApplicationName, typeof(string)) { MaxLength = 254 });
        }

        public void ClearGlobalLinks()
        {
            // ISNULL maps DBNull to '', TRIM strips surrounding spaces, and LEN = 0 matches what
            // is left empty. So a GroupId of null, "" or "  " is deleted, while "G1" is kept.
            // Select returns a snapshot array, so deleting inside the loop does not disturb it.
            // ClearGcfLinks uses the complementary > 0 test.
            foreach (var row in Select($"LEN(TRIM(ISNULL({ColGroupId}, ''))) = 0"))
            {
                row.Delete();
            }
        }

        public void ClearGcfLinks()
        {
            foreach (var row in Select($"LEN(TRIM(ISNULL({ColGroupId}, ''))) > 0"))
            {
                row.Delete();
            }
        }

        public int Max(string columnName)
        {
            // The empty filter aggregates over every row, and columnName is placed into the
            // expression text as it is.
            return Compute("MAX(" + columnName + ")", "").ConvertToInt();
        }

        #region Typed DataRow
        /// <summary>
        /// The cast holds because base.NewRow builds its row through NewRowFromBuilder. The new row
        /// stays detached until it is added to Rows.
        /// </summary>
        public GmLinkRow NewRow()
        {
            return (GmLinkRow)base.NewRow();
        }

        protected override Type GetRowType()
        {
            return typeof(GmLinkRow);
        }

        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return new GmLinkRow(builder);
        }

        public class GmLinkRow : DataRow
        {
            internal GmLinkRow(DataRowBuilder builder) : base(builder)
            {
            }

            /// <summary>
            /// Convert.ToInt32 throws InvalidCastException on DBNull, so reading Id before it is
            /// assigned fails, while the Convert.ToString getters return "" for DBNull.
            /// </summary>
            public int Id { get => Convert.ToInt32(this[ColId]); set => this[ColId] = value; }
            public string Tab1 { get => Convert.ToString(this[ColTab1]); set => this[ColTab1] = value; }
            public string Link1 { get => Convert.ToString(this[ColLink1]); set => this[ColLink1] = value; }
            public string Tab2 { get => Convert.ToString(this[ColTab2]); set => this[ColTab2] = value; }
            public string Link2 { get => Convert.ToString(this[ColLink2]); set => this[ColLink2] = value; }
            public string Verbindung { get => Convert.ToString(this[ColVerbindung]); set => this[ColVerbindung] = value; }

            public string Linktyp { get => Convert.ToString(this[ColLinktyp]); set => this[ColLinktyp] = value; }
            public string GroupId { get => this[ColGroupId].ConvertToString(); set => this[ColGroupId] = value; }
            public string ApplicationName { get => Convert.ToString(this[ColApplicationName]); set => this[ColApplicationName] = value; }
        }
        #endregion
    }
}
