using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using CynoDor.Contracts.Data;
using CynoDor.Contracts.Gis;
using CynoDor.Data.PostgreSQL;
using Xunit;

namespace CynoDor.Tests
{
    /// <summary>
    /// PgDatabase against a PostgreSQL server: PGHOST, PGPORT, PGUSER, PGPASSWORD, PGDATABASE
    /// (defaults 127.0.0.1:5432, cynodor/cynodor, cynodor_test; .ci/run sets the server up).
    /// </summary>
    public class Part023_DataPostgreSQL
    {
        private static string Env(string name, string value) => Environment.GetEnvironmentVariable(name) is string v && v != "" ? v : value;

        private static PgSettings Settings(int? port = null) => new PgSettings(Env("PGHOST", "127.0.0.1"), port ?? int.Parse(Env("PGPORT", "5432")),
            Env("PGUSER", "cynodor"), Env("PGPASSWORD", "cynodor"), Env("PGDATABASE", "cynodor_test"), "public");

        private static string NewName() => "t023_" + Guid.NewGuid().ToString("N").Substring(0, 10);

        private static DataTable Persons(string name)
        {
            var dt = new DataTable(name);
            dt.Columns.Add("id", typeof(int));
            dt.Columns.Add("name", typeof(string)).MaxLength = 20;
            dt.Columns.Add("amount", typeof(decimal));
            dt.PrimaryKey = new[] { dt.Columns["id"] };
            dt.Rows.Add(1, "Anna", 1.5m);
            dt.Rows.Add(2, "O'Brien", 2m);
            return dt;
        }

        private static object Scalar(PgDatabase db, string sql, int id) =>
            db.ExecuteScalar(sql, CommandType.Text, new List<IDatabase.DataParameter> { new IDatabase.DataParameter("id", id) });

        [Fact]
        public void TableFromDataTable_IsCreatedFilledUpdatedReadAndDropped()
        {
            var name = NewName();
            using (var db = new PgDatabase(Settings()))
            {
                Assert.True(db.DatabaseExists(Env("PGDATABASE", "cynodor_test")));
                db.CreateTableFromDatatableWithContent(Persons(name), name);
                try
                {
                    Assert.True(db.TableExists(name));
                    var read = db.GetDataTable(name);
                    Assert.Equal(2, read.Rows.Count);
                    read.Rows.Find(2)["name"] = "Bert";
                    read.Rows.Add(3, "Carl", 3.25m);
                    read.Rows.Find(1).Delete();
                    Assert.True(db.UpdateDataTable(read));

                    var table = db.HandleTableName(name);
                    Assert.Equal("Bert", Scalar(db, $"SELECT name FROM {table} WHERE id = @id", 2));
                    Assert.Equal(3.25m, Scalar(db, $"SELECT amount FROM {table} WHERE id = @id", 3));
                    Assert.Equal(new[] { 2, 3 }, db.GetDataTable(name).Rows.Cast<DataRow>().Select(r => (int)r["id"]).OrderBy(i => i));
                }
                finally
                {
                    db.DropTable(name);
                }
                Assert.False(db.TableExists(name));
            }
        }

        [Fact]
        public void TableFromDataTable_KeepsTimeOfDayWideIntegersAndBytes()
        {
            var name = NewName();
            var dt = new DataTable(name);
            dt.Columns.Add("id", typeof(int));
            dt.Columns.Add("at", typeof(DateTime));
            dt.Columns.Add("big", typeof(long));
            dt.Columns.Add("data", typeof(byte[]));
            dt.Rows.Add(1, new DateTime(2024, 5, 6, 7, 8, 9), 5000000000L, new byte[] { 1, 2 });
            using (var db = new PgDatabase(Settings()))
            {
                db.CreateTableFromDatatableWithContent(dt, name);
                try
                {
                    var row = db.GetDataTable(name).Rows[0];
                    Assert.Equal(new DateTime(2024, 5, 6, 7, 8, 9), row["at"]);
                    Assert.Equal(5000000000L, row["big"]);
                    Assert.Equal(new byte[] { 1, 2 }, row["data"]);
                    var columns = db.GetColumns(name).ToList();
                    Assert.Equal(typeof(long), columns.Single(c => c.Name == "big").Type);
                    // PostgreSQL's type names keep their type and can be searched.
                    Assert.Equal(typeof(DateTime), columns.Single(c => c.Name == "at").Type);
                    Assert.True(columns.Single(c => c.Name == "at").Searchable);
                    Assert.Equal(typeof(bool), new PgColumn { DataType = "boolean" }.Type);
                    Assert.Equal(typeof(double), new PgColumn { DataType = "double precision" }.Type);
                    Assert.True(new PgColumn { DataType = "character varying" }.Searchable);
                    // Columns equal by name are one in hash-based sets.
                    Assert.Equal(4, columns.Concat(db.GetColumns(name)).Distinct().Count());
                }
                finally
                {
                    db.DropTable(name);
                }
            }
        }

        [Fact]
        public void Schema_ListsTablesColumnsAndTableInfo()
        {
            var name = NewName();
            using (var db = new PgDatabase(Settings()))
            {
                db.CreateTableFromDatatableWithContent(Persons(name), name);
                try
                {
                    var table = db.GetTables("public").Single(t => t.Name == name);
                    Assert.Equal(DbTableType.Table, table.TableType);
                    Assert.Equal(new[] { "id", "name", "amount" }, db.GetColumnList(name));
                    Assert.True(db.ColumnExists(name, "amount"));
                    Assert.Equal(new[] { "id" }, db.GetPrimaryKeyColumnNames(name));

                    var info = db.GetTableInfo(name);
                    var columns = info.ColumnInfos.ToDictionary(c => c.ColumnName);
                    Assert.Equal(typeof(int).FullName, columns["id"].DataTypeFullName);
                    Assert.False(columns["id"].AllowNull);
                    Assert.Equal(typeof(string).FullName, columns["name"].DataTypeFullName);
                    Assert.Equal(20, columns["name"].ColumnSize);
                    Assert.Equal(typeof(decimal).FullName, columns["amount"].DataTypeFullName);
                    Assert.Contains(info.ConstraintInfos, c => c.ColumnNames.Contains("id"));
                }
                finally
                {
                    db.DropTable(name);
                }
            }
        }

        [Fact]
        public void Transaction_RollbackDiscardsAndCommitKeeps()
        {
            var name = NewName();
            using (var db = new PgDatabase(Settings()))
            {
                db.CreateTableFromDatatableWithContent(Persons(name), name);
                try
                {
                    var insert = $"INSERT INTO {db.HandleTableName(name)} (id, name) VALUES (@id, @name)";
                    var count = $"SELECT count(*) FROM {db.HandleTableName(name)}";
                    db.BeginTransaction();
                    db.ExecuteNonQuery(insert, CommandType.Text, new List<IDatabase.DataParameter> { new IDatabase.DataParameter("id", 10), new IDatabase.DataParameter("name", "x") });
                    Assert.Equal(3L, db.ExecuteScalar(count));
                    db.RollbackTransaction();
                    Assert.False(db.HasTransaction);
                    Assert.Equal(2L, db.ExecuteScalar(count));

                    db.BeginTransaction();
                    db.ExecuteNonQuery(insert, CommandType.Text, new List<IDatabase.DataParameter> { new IDatabase.DataParameter("id", 11), new IDatabase.DataParameter("name", "y") });
                    db.CommitTransaction();
                    using (var other = new PgDatabase(Settings()))
                        Assert.Equal(3L, other.ExecuteScalar(count));
                }
                finally
                {
                    db.DropTable(name);
                }
            }
        }

        [Fact]
        public void Geometry_IsReadAsWktAndWrittenFromWkt()
        {
            var name = NewName();
            using (var db = new PgDatabase(Settings()))
            {
                db.ExecuteNonQuery($"CREATE TABLE {db.HandleTableName(name)} (id integer PRIMARY KEY, geom geometry)");
                try
                {
                    db.ExecuteNonQuery($"INSERT INTO {db.HandleTableName(name)} VALUES (1, ST_GeomFromText('POINT(1 2)'))");
                    var dt = db.GetDataTableGeom(name, "");
                    Assert.Equal("POINT(1 2)", dt.Rows[0]["geom"]);
                    dt.Rows[0]["geom"] = "POINT(3 4)";
                    dt.Rows.Add(2, "LINESTRING(0 0,1 1)");
                    Assert.True(db.UpdateDataTableGeom(dt));
                    Assert.Equal(new[] { "POINT(3 4)", "LINESTRING(0 0,1 1)" }, db.GetList($"SELECT ST_AsText(geom) FROM {db.HandleTableName(name)} ORDER BY id"));
                }
                finally
                {
                    db.DropTable(name);
                }
            }
        }

        [Fact]
        public void UpdateDataTableGeom_FindsARowWhoseKeyWasEditedByItsOriginalKey()
        {
            var name = NewName();
            using (var db = new PgDatabase(Settings()))
            {
                db.CreateTableFromDatatableWithContent(Persons(name), name);
                try
                {
                    var dt = db.GetDataTableGeom(name, "");
                    var row = dt.Rows.Find(1);
                    row["id"] = 5;
                    row["name"] = "Carl";
                    Assert.True(db.UpdateDataTableGeom(dt));
                    Assert.Equal("Carl", Scalar(db, $"SELECT name FROM {db.HandleTableName(name)} WHERE id = @id", 1));
                }
                finally
                {
                    db.DropTable(name);
                }
            }
        }

        [Fact]
        public void Transaction_SchemaLookupLeavesTheConnectionFree()
        {
            var name = NewName();
            using (var db = new PgDatabase(Settings()))
            {
                db.CreateTableFromDatatableWithContent(Persons(name), name);
                try
                {
                    db.BeginTransaction();
                    Assert.Equal(typeof(string).FullName, db.GetColumnDataType(name, "name"));
                    Assert.Equal(2L, db.ExecuteScalar($"SELECT count(*) FROM {db.HandleTableName(name)}"));
                    db.RollbackTransaction();
                }
                finally
                {
                    db.DropTable(name);
                }
            }
        }

        [Fact]
        public void Ddl_CreateTableFromTableInfoAndChangeColumnsAndIndex()
        {
            var name = NewName();
            using (var db = new PgDatabase(Settings()))
            {
                var code = new CynoDor.Data.DataTools.ColumnInfo { ColumnName = "code", DataTypeFullName = typeof(string).FullName, ColumnSize = 8, AllowNull = false };
                var info = new CynoDor.Data.DataTools.TableInfo { TableName = name };
                info.ColumnInfos.Add(code);
                info.ColumnInfos.Add(new CynoDor.Data.DataTools.ColumnInfo { ColumnName = "flag", DataTypeFullName = typeof(bool).FullName, AllowNull = true });
                db.CreateTable(info);
                try
                {
                    db.AddColumn(name, new CynoDor.Data.DataTools.ColumnInfo { ColumnName = "amount", DataTypeFullName = typeof(decimal).FullName, ColumnSize = 12, ColumnDecimalPlaces = 3, AllowNull = true });
                    db.DropColumn(name, "flag");
                    var columns = db.GetTableInfo(name).ColumnInfos.ToDictionary(c => c.ColumnName);
                    Assert.Equal(new[] { "code", "amount" }, columns.Keys);
                    Assert.Equal(8, columns["code"].ColumnSize);
                    Assert.False(columns["code"].AllowNull);
                    Assert.Equal(3, columns["amount"].ColumnDecimalPlaces);

                    var index = CynoDor.Data.DataTools.IndexInfo.NewUniqueIndex(name, "ux_" + name, code);
                    Assert.False(db.IndexExists(index));
                    db.CreateIndex(index);
                    Assert.True(db.IndexExists(index));
                }
                finally
                {
                    db.DropTable(name);
                }
            }
        }

        [Theory]
        [InlineData(IGisData.DbExpression.Len, "LENGTH((a)::text)")]
        [InlineData(IGisData.DbExpression.IsNull, "CASE WHEN a IS NULL THEN b ELSE a END")]
        [InlineData(IGisData.DbExpression.ConvertToVarchar, "(a)::varchar(b)")]
        [InlineData(IGisData.DbExpression.ConvertWktToGeom, "ST_GeomFromText(a, b)")]
        [InlineData(IGisData.DbExpression.ConvertGeomToWkt, "ST_AsText(a)")]
        [InlineData(IGisData.DbExpression.Concat, "a || b")]
        [InlineData(IGisData.DbExpression.BoolTrue, "True")]
        public void Sql_ExpressionsAndQuoting(IGisData.DbExpression expression, string expected)
        {
            var db = new PgDatabase(Settings());
            Assert.Equal(expected, db.GetExpression(expression, "a", "b"));
            Assert.Equal("'O''Brien'", db.Hq("O'Brien"));
            Assert.Equal("\"geo\".\"My Table\"", db.HandleTableName("geo", "My Table"));
            Assert.Equal("\"public\".\"t\"", db.HandleTableName("", "t"));
        }

        [Fact]
        public void Errors_MissingTableAndBadConnectionThrow()
        {
            using (var db = new PgDatabase(Settings()))
            {
                Assert.False(db.TableExists("t023_missing"));
                Assert.ThrowsAny<Exception>(() => db.GetDataTable("t023_missing"));
                Assert.False(db.HasTransaction);
            }
            using (var db = new PgDatabase(Settings(port: 1)))
                Assert.ThrowsAny<Exception>(() => db.ExecuteScalar("SELECT 1"));
        }
    }
}
