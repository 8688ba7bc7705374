using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using CynoDor.Contracts.Data;
using CynoDor.Contracts.Gis;
using CynoDor.Data.SQLite;
using CynoDor.Data.SQLite.DataTypes;
using Xunit;

namespace CynoDor.Tests
{
    /// <summary>
    /// A Fact that needs SQLite's native library: the served package has none for Arm64.
    /// </summary>
    public sealed class SqliteFactAttribute : FactAttribute
    {
        public SqliteFactAttribute()
        {
            if (RuntimeInformation.ProcessArchitecture == Architecture.Arm64)
                Skip = "No SQLite.Interop native library for Arm64 (Stub.System.Data.SQLite.Core.NetStandard ships linux-x64 only).";
        }
    }

    /// <summary>
    /// SqliDatabase on a SQLite file in a temp folder, as 032 exports GIS tables.
    /// </summary>
    public class Part024_DataSQLite : IDisposable
    {
        private readonly string _path = Path.Combine(Path.GetTempPath(), "t024_" + Guid.NewGuid().ToString("N") + ".sqlite");

        public void Dispose()
        {
            GC.Collect();
            GC.WaitForPendingFinalizers();
            if (File.Exists(_path)) File.Delete(_path);
        }

        private SqliDatabase NewDatabase()
        {
            var db = new SqliDatabase(new SqliSettings(_path));
            db.CreateDatabase(_path);
            return db;
        }

        private static DataTable Persons(string name)
        {
            var dt = new DataTable(name);
            dt.Columns.Add("id", typeof(int));
            dt.Columns.Add("name", typeof(string)).MaxLength = 20;
            dt.Columns.Add("amount", typeof(double));
            dt.PrimaryKey = new[] { dt.Columns["id"] };
            dt.Rows.Add(1, "Anna", 1.5);
            dt.Rows.Add(2, "O'Brien", 2.0);
            return dt;
        }

        [SqliteFact]
        public void TableFromDataTable_IsCreatedFilledUpdatedReadAndDropped()
        {
            using (var db = NewDatabase())
            {
                Assert.True(db.DatabaseExists(_path));
                Assert.True(db.CreateTableFromDatatableWithContent(Persons("persons"), "persons"));
                Assert.True(db.TableExists("persons"));

                var read = db.GetDataTable("persons");
                Assert.Equal(2, read.Rows.Count);
                read.Rows.Find(2L)["name"] = "Bert";
                read.Rows.Add(3, "Carl", 3.25);
                read.Rows.Find(1L).Delete();
                Assert.True(db.UpdateDataTable(read));

                var byId = new List<IDatabase.DataParameter> { new IDatabase.DataParameter("@id", 2) };
                Assert.Equal("Bert", db.ExecuteScalar("SELECT name FROM persons WHERE id = @id", CommandType.Text, byId));
                Assert.Equal(new[] { "2", "3" }, db.GetList("SELECT id FROM persons ORDER BY id"));

                db.DropTable("persons");
                Assert.False(db.TableExists("persons"));
            }
        }

        [SqliteFact]
        public void TableFromDataTable_TakesAKeyOfTwoColumns()
        {
            var dt = new DataTable("pairs");
            dt.Columns.Add("a", typeof(int));
            dt.Columns.Add("b", typeof(string));
            dt.PrimaryKey = new[] { dt.Columns["a"], dt.Columns["b"] };
            dt.Rows.Add(1, "x");
            dt.Rows.Add(1, "y");
            using (var db = NewDatabase())
            {
                db.CreateTableFromDatatableWithContent(dt, "pairs");
                Assert.Equal(new[] { "a", "b" }, db.GetPrimaryKeyColumnNames("pairs"));
                Assert.Equal(2L, db.ExecuteScalar("SELECT count(*) FROM pairs"));
            }
        }

        [SqliteFact]
        public void Schema_ListsTablesColumnsAndTableInfo()
        {
            using (var db = NewDatabase())
            {
                db.CreateTableFromDatatableWithContent(Persons("persons"), "persons");

                // The FDO metadata tables stay out of the list.
                var table = Assert.Single(db.GetTables());
                Assert.Equal("persons", table.Name);
                Assert.Equal(DbTableType.Table, table.TableType);
                Assert.Equal(4, db.GetTables(true).Count());

                var columns = db.GetColumns("persons").ToList();
                Assert.Equal(new[] { "id", "name", "amount" }, columns.Select(c => c.Name));
                Assert.Equal(SqliColumn.SqliDataType.dtString, columns[1].DataType2);
                Assert.Equal(20, columns[1].DataTypeLength);
                Assert.Equal(new[] { "id" }, db.GetPrimaryKeyColumnNames("persons"));
                Assert.True(db.ColumnExists("persons", "AMOUNT"));

                var info = db.GetTableInfo("persons").ColumnInfos.ToDictionary(c => c.ColumnName);
                Assert.Equal(typeof(string).FullName, info["name"].DataTypeFullName);
                Assert.Equal(20, info["name"].ColumnSize);
                Assert.Equal(typeof(double).FullName, info["amount"].DataTypeFullName);
            }
        }

        [SqliteFact]
        public void DataTable_QueryOfSomeColumnsOfTheTable()
        {
            using (var db = NewDatabase())
            {
                db.CreateTableFromDatatableWithContent(Persons("persons"), "persons");
                var read = db.GetDataTable("persons", "SELECT id, name FROM persons ORDER BY id");
                Assert.Equal(new[] { "id", "name" }, read.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
                Assert.Equal("O'Brien", read.Rows[1]["name"]);
            }
        }

        [SqliteFact]
        public void Transaction_RollbackDiscardsAndCommitKeeps()
        {
            using (var db = NewDatabase())
            {
                db.CreateTableFromDatatableWithContent(Persons("persons"), "persons");
                var insert = "INSERT INTO persons (id, name) VALUES (@id, @name)";
                db.BeginTransaction();
                db.ExecuteNonQuery(insert, CommandType.Text, new List<IDatabase.DataParameter> { new IDatabase.DataParameter("@id", 10), new IDatabase.DataParameter("@name", "x") });
                Assert.Equal(3L, db.ExecuteScalar("SELECT count(*) FROM persons"));
                db.RollbackTransaction();
                Assert.Equal(2L, db.ExecuteScalar("SELECT count(*) FROM persons"));

                db.BeginTransaction();
                db.ExecuteNonQuery(insert, CommandType.Text, new List<IDatabase.DataParameter> { new IDatabase.DataParameter("@id", 11), new IDatabase.DataParameter("@name", "y") });
                db.CommitTransaction();
                using (var other = new SqliDatabase(_path))
                    Assert.Equal(3L, other.ExecuteScalar("SELECT count(*) FROM persons"));
            }
        }

        [SqliteFact]
        public void Ddl_CreateTableFromTableInfoAndDataTableGivesTheColumnTypes()
        {
            using (var db = NewDatabase())
            {
                var info = new CynoDor.Data.DataTools.TableInfo { TableName = "things" };
                info.ColumnInfos.Add(new CynoDor.Data.DataTools.ColumnInfo { ColumnName = "code", DataTypeFullName = typeof(string).FullName, ColumnSize = 8, AllowNull = false });
                info.ColumnInfos.Add(new CynoDor.Data.DataTools.ColumnInfo { ColumnName = "flag", DataTypeFullName = typeof(bool).FullName, AllowNull = true });
                db.CreateTable(info);
                var created = db.GetTableInfo("things").ColumnInfos.ToDictionary(c => c.ColumnName);
                Assert.Equal("character varying (8)", created["code"].DataTypeFullName);
                Assert.False(created["code"].AllowNull);
                Assert.Equal(typeof(bool).FullName, created["flag"].DataTypeFullName);
                Assert.True(created["flag"].AllowNull);

                var colList = new List<string>();
                db.CreateTable(Persons("people"), ref colList);
                Assert.Equal(new[] { "id", "name", "amount" }, colList);
                Assert.Equal(typeof(string), db.GetColumns("people").Single(c => c.Name == "name").Type);
                Assert.Equal(0L, db.ExecuteScalar("SELECT count(*) FROM people"));
            }
        }

        [Theory]
        [InlineData(IGisData.DbExpression.Len, "length(a)")]
        [InlineData(IGisData.DbExpression.IsNull, "ifnull(a, b)")]
        [InlineData(IGisData.DbExpression.Year, "CAST(strftime('%Y', a) AS INTEGER)")]
        [InlineData(IGisData.DbExpression.Concat, "a || b")]
        [InlineData(IGisData.DbExpression.Max, "Max(a)")]
        public void Sql_ExpressionsAndQuoting(IGisData.DbExpression expression, string expected)
        {
            var db = new SqliDatabase(_path);
            Assert.Equal(expected, db.GetExpression(expression, "a", "b"));
            Assert.Equal("'O''Brien'", db.Hq("O'Brien"));
            Assert.Throws<NotSupportedException>(() => db.GetExpression(IGisData.DbExpression.ConvertWktToGeom, "a"));
        }

        [SqliteFact]
        public void Errors_MissingTableAndMissingFileThrow()
        {
            using (var db = NewDatabase())
            {
                Assert.False(db.TableExists("missing"));
                Assert.ThrowsAny<Exception>(() => db.GetDataTable("missing"));
            }
            using (var db = new SqliDatabase(Path.Combine(Path.GetTempPath(), "t024_missing.sqlite")))
                Assert.IsType<FileNotFoundException>(Assert.Throws<Exception>(() => db.ExecuteScalar("SELECT 1")).InnerException);
        }
    }
}
