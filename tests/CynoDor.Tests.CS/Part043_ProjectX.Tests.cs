using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using CynoDor.Contracts.Gis;
using CynoDor.Data.PostgreSQL;
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.Project.ManagementData;
using CynoDor.ProjectX.Manager.ViewModels;
using CynoDor.ProjectX.Search.Engine;
using CynoDor.ProjectX.Search.QueryBuilder;
using CynoDor.ProjectX.Search.QueryBuilder.Clauses;
using CynoDor.ProjectX.Search.QueryBuilder.Enums;
using CynoDor.ProjectX.Search.QueryBuilder.Oracle;
using CynoDor.ProjectX.Search.QueryBuilder.PostGis;
using CynoDor.ProjectX.Search.QueryBuilder.SqlServer;
using Xunit;

namespace CynoDor.Tests
{
    /// <summary>
    /// 043 CynoDor.ProjectX: the attribute search's query builders (one per DBMS) and the search engine over PostGIS
    /// (PGHOST etc., defaults 127.0.0.1:5432 cynodor/cynodor cynodor_test). The builders write values into the SQL
    /// as escaped literals, as their code does. The macro manager and search screens are WPF (Mono has none).
    /// </summary>
    public class Part043_ProjectX
    {
        private static string Env(string name, string value) => Environment.GetEnvironmentVariable(name) is string v && v != "" ? v : value;

        private static readonly SearchTable T = new SearchTable { Name = "t", Schema = "public" };

        private static string PgWhere(ComparisonType op, object value)
        {
            var qb = new PgQueryBuilder();
            qb.SelectFromTable(T);
            qb.AddWhere(new WhereClause(new SearchColumn("c", T), op, value));
            return qb.BuildQuery();
        }

        [Theory]
        [InlineData(ComparisonType.Equals, 5, "\"t\".\"c\" = 5")]
        [InlineData(ComparisonType.NotEquals, "a", "\"t\".\"c\" <> E'a'")]
        [InlineData(ComparisonType.GreaterThen, 1.5, "\"t\".\"c\" > 1.5")]
        [InlineData(ComparisonType.GreaterOrEquals, 2, "\"t\".\"c\" >= 2")]
        [InlineData(ComparisonType.LessThen, 2, "\"t\".\"c\" < 2")]
        [InlineData(ComparisonType.LessOrEquals, 2, "\"t\".\"c\" <= 2")]
        [InlineData(ComparisonType.Like, "%O'B\\r%", "\"t\".\"c\" LIKE E'%O''B\\\\r%'")]
        [InlineData(ComparisonType.NotLike, "%a%", "NOT \"t\".\"c\" LIKE E'%a%'")]
        [InlineData(ComparisonType.Equals, null, "\"t\".\"c\" IS NULL")]
        [InlineData(ComparisonType.NotEquals, null, "NOT \"t\".\"c\" IS NULL")]
        [InlineData(ComparisonType.Intersects, "g", "ST_Intersects(\"t\".\"c\", E'g') = 'TRUE'")]
        [InlineData(ComparisonType.Within, "g", "ST_Within(\"t\".\"c\", E'g') = 'TRUE'")]
        public void PgQueryBuilder_WritesEachComparison(ComparisonType op, object value, string expected)
        {
            Assert.Equal("SELECT \"t\".* FROM \"public\".\"t\"  WHERE (" + expected + ") ", PgWhere(op, value));
        }

        [Fact]
        public void QueryBuilders_InListsNullRulesAndTheRestOfTheSelect()
        {
            Assert.Contains("WHERE (\"t\".\"c\" IN (1, E'a'))", PgWhere(ComparisonType.In, new List<object> { 1, "a" }));
            Assert.Contains("ST_Contains(\"t\".\"c\", ST_MakePoint(1,2)) = 'TRUE'", PgWhere(ComparisonType.Contains, new SqlLiteral("ST_MakePoint(1,2)")));
            Assert.Throws<Exception>(() => PgWhere(ComparisonType.Like, DBNull.Value));

            // Sub clauses (AND / OR) of one column, two levels (OR), columns, order, distinct, top: per DBMS.
            var u = new SearchTable { Name = "u" };
            BaseQueryBuilder Build(BaseQueryBuilder qb)
            {
                var range = new WhereClause(new SearchColumn("n", T), ComparisonType.GreaterOrEquals, 1);
                range.AddClause(LogicOperator.And, new WhereClause(null, ComparisonType.LessOrEquals, 9));
                qb.SelectFromTable(T);
                qb.SelectColumns(new ColumnBase[] { new SearchColumn("id", T), new SearchColumn("n", T) });
                qb.AddWhere(range);
                qb.AddWhere(new WhereClause(new SearchColumn("s", T), ComparisonType.Equals, "x"));
                qb.WhereStatement.Add(new WhereClause(new SearchColumn("id", T), ComparisonType.Equals, 0), 2);
                qb.AddJoinRange(new[] { new JoinClause(LinkType.LeftJoin, T, "uid", ComparisonType.Equals, u, "id") });
                qb.AddOrderBy("n", Sorting.Descending);
                qb.Distinct = true;
                qb.TopRecords = 3;
                return qb;
            }
            // Only table t is needed: the join is left out.
            Assert.Equal("SELECT DISTINCT \"t\".\"id\",\"t\".\"n\"  FROM \"public\".\"t\"  WHERE ((\"t\".\"n\" >= 1 AND \"t\".\"n\" <= 9) AND (\"t\".\"s\" = E'x')) OR (\"t\".\"id\" = 0)  ORDER BY \"n\" DESC ",
                Build(new PgQueryBuilder()).BuildQuery());
            Assert.StartsWith("SELECT DISTINCT TOP 3 [t].[id],[t].[n]", Build(new SqlQueryBuilder()).BuildQuery());
            Assert.Contains("([t].[n] >= 1 AND [t].[n] <= 9) AND ([t].[s] = 'x')", Build(new SqlQueryBuilder()).BuildQuery());

            // A where clause on the joined table needs both: the join is written.
            var qbJoin = Build(new OraQueryBuilder());
            qbJoin.AddWhere(new WhereClause(new SearchColumn("name", u), ComparisonType.Like, "A%"));
            Assert.Contains("FROM  public.t LEFT JOIN u ON t.uid = u.id  WHERE", qbJoin.BuildQuery());
        }

        [Fact]
        public void SearchEngine_FindsRowsInPostGis()
        {
            var name = "t043_" + Guid.NewGuid().ToString("N").Substring(0, 10);
            var settings = new PgSettings(Env("PGHOST", "127.0.0.1"), int.Parse(Env("PGPORT", "5432")), Env("PGUSER", "cynodor"),
                Env("PGPASSWORD", "cynodor"), Env("PGDATABASE", "cynodor_test"), "public");
            using (var db = new PgDatabase(settings))
            {
                db.ExecuteNonQuery($"CREATE TABLE public.\"{name}\" (id int PRIMARY KEY, name text, amount numeric, geom geometry(Point))");
                try
                {
                    db.ExecuteNonQuery($"INSERT INTO public.\"{name}\" VALUES (1, 'Anna', 1.5, ST_MakePoint(1,1)), (2, 'Hanna', 3, ST_MakePoint(5,5)), (3, 'Bert', 4, ST_MakePoint(6,6))");
                    var table = new ResultTable { Name = name, Schema = "public" };
                    table.ResultColumns.Add(new ResultColumn { Name = "id", Table = table });
                    table.ResultColumns.Add(new ResultColumn { Name = "name", Table = table });
                    var engine = new SearchEngine(new SearchConfig()) { DatabaseType = IGis.TableType.PostGis, Database = db };
                    var nameCol = new SearchColumn("name", table);

                    engine.AddSearchTerm(new WhereClause(nameCol, ComparisonType.Like, engine.WildCardAny + "nna" + engine.WildCardAny));
                    engine.AddSearchTerm(new WhereClause(new SearchColumn("amount", table), ComparisonType.GreaterOrEquals, 2m));
                    // The value list of a column leaves its own term out: the names with amount >= 2.
                    Assert.Equal(new object[] { "", "Bert", "Hanna" }, engine.GetColumnValueList(engine.GetColumnQuery(nameCol), nameCol).ToArray());
                    var rows = db.GetDataTable(string.Empty, engine.GetSearchQuery(table), true).Rows.Cast<DataRow>();
                    Assert.Equal(new object[] { 2 }, rows.Select(r => r["id"]).ToArray());

                    // A term with an empty value takes the column's term out.
                    engine.AddSearchTerm(new WhereClause(new SearchColumn("amount", table), ComparisonType.GreaterOrEquals, ""));
                    rows = db.GetDataTable(string.Empty, engine.GetSearchQuery(table), true).Rows.Cast<DataRow>();
                    Assert.Equal(new object[] { 1, 2 }, rows.Select(r => r["id"]).OrderBy(i => i).ToArray());

                    // The PostGIS builder's spatial comparison runs on the server.
                    var qb = new PgQueryBuilder();
                    qb.SelectFromTable(table);
                    qb.SelectColumns(table.ResultColumns);
                    qb.AddWhere(new WhereClause(new SearchColumn("geom", table), ComparisonType.Within, new SqlLiteral("ST_MakeEnvelope(0,0,2,2)")));
                    rows = db.GetDataTable(string.Empty, qb.BuildQuery(), true).Rows.Cast<DataRow>();
                    Assert.Equal(new object[] { 1 }, rows.Select(r => r["id"]).ToArray());
                }
                finally
                {
                    db.ExecuteNonQuery($"DROP TABLE public.\"{name}\"");
                }
            }
        }

        // A join target keeps its schema, and an IN list may be typed.
        [Fact]
        public void QueryBuilders_JoinTargetSchemaAndTypedInList()
        {
            var a = new SearchTable { Name = "a", Schema = "gis" };
            var b = new SearchTable { Name = "b", Schema = "ext" };
            string Build(BaseQueryBuilder qb)
            {
                qb.SelectFromTable(a);
                qb.AddJoinRange(new[] { new JoinClause(LinkType.LeftJoin, a, "id", ComparisonType.Equals, b, "aid") });
                qb.AddWhere(new WhereClause(new SearchColumn("id", b), ComparisonType.In, new List<int> { 1, 2 }));
                return qb.BuildQuery();
            }
            Assert.Contains("gis.a LEFT JOIN ext.b ON a.id = b.aid  WHERE (b.id IN (1, 2))", Build(new OraQueryBuilder()));
            Assert.Contains("[gis].[a] LEFT JOIN [ext].[b] ON [a].[id] = [b].[aid]  WHERE ([b].[id] IN (1, 2))", Build(new SqlQueryBuilder()));
        }

        // An outer join to a table outside the search path, with bool, timestamp and typed-list filters, runs on the server.
        [Fact]
        public void PgQueryBuilder_OuterJoinToOtherSchemaWithTypedFilters()
        {
            var s = "s043_" + Guid.NewGuid().ToString("N").Substring(0, 10);
            var settings = new PgSettings(Env("PGHOST", "127.0.0.1"), int.Parse(Env("PGPORT", "5432")), Env("PGUSER", "cynodor"),
                Env("PGPASSWORD", "cynodor"), Env("PGDATABASE", "cynodor_test"), "public");
            using (var db = new PgDatabase(settings))
            {
                db.ExecuteNonQuery($"CREATE SCHEMA {s}; CREATE TABLE {s}.a (id int, flag boolean, ts timestamp); CREATE TABLE {s}.b (aid int, name text)");
                try
                {
                    db.ExecuteNonQuery($"INSERT INTO {s}.a VALUES (1, true, '2024-01-01 13:00'), (2, true, '2024-01-01 11:00'), (3, false, '2024-01-01 14:00'), (4, true, '2024-01-02 00:00')");
                    db.ExecuteNonQuery($"INSERT INTO {s}.b VALUES (1, 'x'), (2, 'x'), (3, 'x'), (4, 'x')");
                    var a = new SearchTable { Name = "a", Schema = s };
                    var b = new SearchTable { Name = "b", Schema = s };
                    var qb = new PgQueryBuilder();
                    qb.SelectFromTable(a);
                    qb.SelectColumns(new ColumnBase[] { new SearchColumn("id", a) });
                    qb.AddJoinRange(new[] { new JoinClause(LinkType.OuterJoin, a, "id", ComparisonType.Equals, b, "aid") });
                    qb.AddWhere(new WhereClause(new SearchColumn("name", b), ComparisonType.Equals, "x"));
                    qb.AddWhere(new WhereClause(new SearchColumn("flag", a), ComparisonType.Equals, true));
                    qb.AddWhere(new WhereClause(new SearchColumn("ts", a), ComparisonType.GreaterOrEquals, new DateTime(2024, 1, 1, 12, 0, 0)));
                    qb.AddWhere(new WhereClause(new SearchColumn("id", a), ComparisonType.In, new List<int> { 1, 2, 3 }));
                    var rows = db.GetDataTable(string.Empty, qb.BuildQuery(), true).Rows.Cast<DataRow>();
                    Assert.Equal(new object[] { 1 }, rows.Select(r => r["id"]).ToArray());
                }
                finally
                {
                    db.ExecuteNonQuery($"DROP SCHEMA {s} CASCADE");
                }
            }
        }

        [Fact]
        public void MacroViewModel_EditSaveRefreshAndGlobalGroupRules()
        {
            var vm = new MacroViewModel { Macro = new Macro { Name = "m", MacroType = MacroTypeEnum.Theme } };
            Assert.Equal(MacroViewModel.GlobalGroupName, vm.Group.Name);      // no group link: the global group
            Assert.True(vm.CanRefreshMacro);
            Assert.False(new MacroViewModel { Macro = new Macro { MacroType = MacroTypeEnum.Tool } }.CanRefreshMacro);

            Assert.False(vm.CanSaveMacro);
            vm.EditMacro();
            Assert.True(vm.CanSaveMacro);
            vm.HasChanged = true;
            vm.SaveMacro();
            Assert.False(vm.CanSaveMacro);
            Assert.False(vm.HasChanged);
        }
    }
}
