using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using CynoDor.Extensions;
using Xunit;

namespace CynoDor.Tests
{
    // CynoDor.Extensions (018_CynoDor/src/Extensions): the helpers every part calls.
    public class Part000_ExtensionsTests
    {
        private enum Kind { [Description("Erste Art")] First, Second }

        [Fact]
        public void NullChecks_TreatDbNullAsNull()
        {
            Assert.True(((object)null).IsNull());
            Assert.True(DBNull.Value.IsNull());
            Assert.True("x".IsNotNull());
            Assert.True(((string)null).IsEmpty() && "".IsNullOrEmpty() && "a".IsNotEmpty());
            Assert.True("  ".IsNotEmpty() && "  ".IsEmpty(true));
            Assert.True(new List<string>().IsNullOrEmpty() && new[] { "a" }.IsNotEmpty());
        }

        [Theory]
        [InlineData("12", 0, 12)]
        [InlineData("", 7, 7)]
        [InlineData("abc", -1, -1)]
        [InlineData(null, 3, 3)]
        public void ConvertTo_FallsBackToDefault(string value, int defaultValue, int expected)
        {
            Assert.Equal(expected, ((object)value).ConvertTo(defaultValue));
        }

        [Fact]
        public void ConvertTo_DbNullAndEnums()
        {
            Assert.Equal("-", DBNull.Value.ConvertToString("-"));
            Assert.Equal(Kind.Second, ((object)"second").ConvertTo(Kind.First));
            Assert.Equal(3.0, ((object)"3").ConvertToDouble());
        }

        [Theory]
        [InlineData("T", true)]
        [InlineData("F", false)]
        [InlineData("1", true)]
        [InlineData("0", false)]
        [InlineData("Ja", true)]
        [InlineData("", false)]
        public void ToBool_ReadsMapBasicAndSettingValues(string value, bool expected)
        {
            Assert.Equal(expected, value.ToBool());
        }

        [Fact]
        public void StringCompares_IgnoreCase()
        {
            Assert.True("SELECTABLE On".StartsWithIC("selectable"));
            Assert.True("tab_AB12".EndsWithIC("_ab12"));
            Assert.True(".sdo_point.x".EndsWithIC(".sdo_srid", ".SDO_POINT.X"));
            Assert.True("Group|Karten".ContainsIC("group|"));
            Assert.False(((string)null).StartsWithIC("a"));
            Assert.True("Name".IsEqual("NAME", true));
            Assert.False("Name".IsEqual("NAME"));
            Assert.True(((string)null).IsEqual(""));
            Assert.True(".GCX".IsIn(".gcf", ".gcx"));
            Assert.True(new[] { "mi_style", "geom" }.ContainsIC("GEOM"));
        }

        [Fact]
        public void TextHelpers()
        {
            Assert.Equal("Die Tabelle [Orte] fehlt", $"Die Tabelle {"Orte".Highlight()} fehlt");
            Assert.Equal("\"Orte\"", "Orte".Quote());
            Assert.Equal("[a],[b]", new List<string> { "a", "b" }.QuoteJoin(",", "[", "]"));
            Assert.Equal("app.mbx", "app".EnsureEndsWith(".mbx"));
            Assert.Equal("app.MBX", "app.MBX".EnsureEndsWith(".mbx"));
            Assert.Equal("1234", "123456789".TrimToMaxLength(4));
            Assert.Equal("parcels", "parcels_AB12".ReplaceWith("_ab12", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase));
            Assert.Equal(" t ", "Select a From t Where x".GetBetween("from", "where", true));
            Assert.Equal("", "Select a From t".GetBetween("From", "Where", true));
            Assert.Equal(" x", "Select a From t Where x".GetAfter("Where"));
            Assert.Equal(new Version(1, 2, 3), "1.2.3".ToVersion());
            Assert.Null("".ToVersion());
            Assert.Equal("1, 2, 3", new[] { 1, 2, 3 }.Join(", "));
        }

        [Fact]
        public void Enums_NameDescriptionAndParse()
        {
            Assert.Equal("Second", Kind.Second.GetEnumName());
            Assert.Equal("Erste Art", Kind.First.GetEnumDescription());
            Assert.Equal("Second", Kind.Second.GetEnumDescription());
            Assert.Equal(Kind.Second, Kind.First.GetEnum<Kind>("SECOND"));
            Assert.Equal(Kind.Second, EnumExtensions.GetEnum<Kind>(Kind.Second, "unbekannt"));
        }

        [Fact]
        public void AddUnique_KeepsListsFreeOfRepeats()
        {
            var tables = new List<string> { "Orte" };
            tables.AddUnique("ORTE", true);
            tables.AddUnique("ORTE");
            tables.AddRangeUnique(new[] { "Orte", "Wege" });
            Assert.Equal(new[] { "Orte", "ORTE", "Wege" }, tables);

            var names = new Dictionary<string, string> { { "a", "tmp1" }, { "b", "tmp2" } };
            names.RemoveByValue("tmp1");
            Assert.Equal(new[] { "b" }, names.Keys);
        }

        [Fact]
        public void DataRow_ReadsFieldsWithDefaults()
        {
            var table = new DataTable();
            table.Columns.Add("Name", typeof(string));
            table.Columns.Add("Anzahl", typeof(int));
            table.Columns.Add("Datum", typeof(DateTime));
            table.Columns.Add("Preis", typeof(decimal));
            DataRow row = table.Rows.Add("Ort", DBNull.Value, DBNull.Value, 12.34m);

            Assert.Equal("Ort", row.GetString("Name"));
            Assert.Equal(-1, row.GetInt32("Anzahl", -1));
            Assert.Null(row.GetDateTimeNullable("Datum"));
            Assert.Equal(5L, row.Get<long>("Name", 5L));
            Assert.Equal(12.34m, row.GetDecimal("Preis"));
        }
    }
}
