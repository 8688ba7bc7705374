/*
 * Builds SQL queries for a search screen in the dialect chosen by DatabaseType, runs them through
 * Database, and keeps the active filter clauses that search controls add, replace or remove. Each
 * change to those clauses raises SearchChanged. Result, type-ahead and value-list queries combine
 * the configured joins with the stored clauses. Result rows can then be turned into a GIS
 * selection through a temporary table. DatabaseType must be SQL Server, Oracle or PostGIS before
 * any query or wildcard is requested, because GetQueryBuilder returns null for every other type.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using CynoDor.Contracts.Data;
using System.Windows.Controls;
using CynoDor.Contracts.Gis;
using CynoDor.Developer;
using CynoDor.ProjectX.Search.QueryBuilder;
using CynoDor.ProjectX.Search.QueryBuilder.Clauses;
using CynoDor.ProjectX.Search.QueryBuilder.Enums;
using CynoDor.ProjectX.Search.QueryBuilder.Oracle;
using CynoDor.ProjectX.Search.QueryBuilder.PostGis;
using CynoDor.ProjectX.Search.QueryBuilder.SqlServer;
using CynoDor.ProjectX.Search.ViewModels;
using CynoDor.Project.Management.Shared;
using CynoDor.Project.Management.Shared.Types.Search;

namespace CynoDor.ProjectX.Search.Engine
{
    public class SearchEngine
    {
        public event SearchChangedEventHandler SearchChanged;
        private SearchConfig SearchConfig{ get; }
        public IGis.TableType DatabaseType { get; set; }
        public IDatabase Database { get; set; }
        /// <summary>
        /// Only AddSearchTerm adds to this list, so it holds at most one clause per column name and
        /// table object.
        /// </summary>
        private List<WhereClause> SearchTerms { get; set; }
        public bool HasSearchTerms => SearchTerms.Any();
        /// <summary>
        /// Each access creates a new builder, so both wildcards follow the current DatabaseType.
        /// </summary>
        public string WildCardAny => GetQueryBuilder().WildCardAny; 
        public string WildCardSingle => GetQueryBuilder().WildCardSingle;
       
        public SearchEngine(SearchConfig searchCfg)
        {
            SearchConfig = searchCfg;
            SearchTerms = new List<WhereClause>();
        }

        public void AddSearchTerm(WhereClause term)
        {
            // A match needs the same column name and the very same table object; an equal but
            // separate table object counts as a different column.
            WhereClause whc = SearchTerms.FirstOrDefault(s => s.Column.Name == term.Column.Name && (object)s.Column.Table == (object)term.Column.Table);
            if (whc == null)
            {
                // A new term is stored only if its value converts to a non-empty string; an empty
                // value for a column with no term changes nothing.
                if (term.Value.ConvertTo<string>("").IsNotEmpty())
                {
                    SearchTerms.Add(term);
                    Console.WriteLine(term + " added");
                }
            }
            else if(term.Value == null || term.Value.ToString().IsEmpty())
            {
                // Clearing the value of a column that already has a term removes that term from
                // the filter.
                SearchTerms.Remove(whc);
                Console.WriteLine(whc + " removed");
            }
            else
            {
                // Replacing in place keeps the clause at its position, so the order of where
                // clauses stays the same.
                int i = SearchTerms.IndexOf(whc);
                SearchTerms[i] = term;
                Console.WriteLine(term + " replaced");
            }
            // Raised on every call, including when the list did not change.
            SearchChanged?.Invoke();
        }
        
        /// <summary>
        /// Returns distinct rows of the result table's columns, joined by the configured links and
        /// filtered by every stored term.
        /// </summary>
        public string GetSearchQuery(ResultTable resultTable)
        {
            BaseQueryBuilder sqlquery = GetQueryBuilder();
            sqlquery.SelectFromTable(resultTable);
            sqlquery.SelectColumns(resultTable.ResultColumns.Select(c => (ColumnBase)c));
            sqlquery.AddJoinRange(SearchConfig.Links);
            sqlquery.AddWhereRange(SearchTerms);
            sqlquery.Distinct = true;
            return sqlquery.BuildQuery();
        }

        public DataTable GetSearchResult(string selectClause)
        {
            try
            {
                Globals.InfoDev.Debug.Write(selectClause);
                // The query text is logged first so it can be checked when the database call
                // fails.
                DataTable dt = Database.GetDataTable(string.Empty, selectClause, true);
                foreach (DataColumn dc in dt.Columns)
                {
                    // Clears ReadOnly on every column so values in the returned table can be
                    // changed afterwards.
                    dc.ReadOnly = false;
                }
                return dt;
            }
            catch (Exception ex)
            {
                Globals.InfoDev.Message.Show(ex);
                // On failure the error is shown and null is returned, so callers must check for
                // null.
                return null;
            }
        }

        /// <summary>
        /// Selects the rows chosen in the result grid, or all rows if none are chosen, in the GIS
        /// by primary key. For example, three chosen rows with keys 5, 9 and 12 give a query with
        /// key IN (5, 9, 12), a top limit of 3 and ascending key order. MapInfo tables use their
        /// own selection path.
        /// </summary>
        public bool CreateSelection(ResultTableControlViewModel resultTabvm, IGis.TableType type)
        {
            bool res = false;
            ResultColumn primKeyColumn = resultTabvm.PrimaryKeyColumn;
            if (primKeyColumn.IsNotNull())
            {
                IList sel = resultTabvm.ResultCtrl.SelectedItems.Count >0 ? resultTabvm.ResultCtrl.SelectedItems : resultTabvm.ResultCtrl.Items;
                // An empty grid returns false without a message.
                if (sel.Count ==0) return false;
                List<object> ids = sel.Cast<object>().Select(selItem => ((DataRowView) selItem).Row[primKeyColumn.Name]).ToList();
                BaseQueryBuilder sqlquery = GetQueryBuilder();
                sqlquery.SelectFromTable(resultTabvm.ResultTable);
                sqlquery.AddWhere(new WhereClause(primKeyColumn, ComparisonType.In, ids));
                // Limits the rows to the number of chosen grid rows.
                sqlquery.TopClause = new TopClause(sel.Count);
                sqlquery.AddOrderBy(primKeyColumn.Name, Sorting.Ascending);
                switch (type)
                {
                    case IGis.TableType.MapInfo:
                        res = CreateSelectionInMI(resultTabvm.ResultTable.Name, sqlquery.BuildQuery());
                        break;
                    default:
                        res = CreateSelection(resultTabvm.ResultTable.Name, sqlquery.BuildQuery());
                        break;
                }
            }
            else
                Globals.InfoDev.Message.Show(new Exception("Es konnte für die Tabelle kein Primärschlüssel ermittelt werden."));
            return res;
        }

        /// <summary>
        /// Closes any temporary table left from an earlier run, builds a new one from the query,
        /// and selects matching rows in the named table. The finally block closes the temporary
        /// table again, whether or not this succeeds.
        /// </summary>
        private bool CreateSelectionInMI(string tableName, string sqlWhere)
        {
            bool result=false;
            IGisData gData =  Globals.InfoDev.DataGis;
            try
            {
                Globals.InfoDev.Debug.Write("ApplicationInfo.GetInfo.Gis.GisData Typ: " + gData.GetType().FullName, "SearchBL CreateSelection");
                gData.Table("SearchResultTmp").Close();
                gData.CreateTempTable(tableName, "SearchResultTmp", sqlWhere);
                result = gData.CreateSelectionMiFromTable("SearchResultTmp", tableName);
            }
            catch (Exception ex)
            {
                Globals.InfoDev.Message.Show(ex);
            }
            finally
            {
                gData.Table("SearchResultTmp").Close();
            }
            return result;
        }

        /// <summary>
        /// Same steps as CreateSelectionInMI, but it calls CreateSelectionFromTable and leaves the
        /// temporary table open once it returns.
        /// </summary>
        private bool CreateSelection(string tableName, string sqlWhere)
        {
            bool result =false;
            IGisData gData = Globals.InfoDev.DataGis;
            try
            {
                Globals.InfoDev.Debug.Write("ApplicationInfo.GetInfo.Gis.GisData Typ: " + gData.GetType().FullName, "SearchBL CreateSelection");
                gData.Table("SearchResultTmp").Close();
                gData.CreateTempTable(tableName, "SearchResultTmp", sqlWhere);
                result = gData.CreateSelectionFromTable("SearchResultTmp", tableName);
            }
            catch (Exception ex)
            {
                Globals.InfoDev.Message.Show(ex);
            }
            return result;
        }

        /// <summary>
        /// This is an iterator, so the query is built and LastQuery is set only when enumeration
        /// starts.
        /// </summary>
        public IEnumerable<string> GetTypeAheadResult(WhereClause term, SearchColumnControlViewModel searchCtrlVM)
        {
            BaseQueryBuilder sqlquery = GetQueryBuilder();
            sqlquery.SelectFromTable(searchCtrlVM.Column.Table);
            sqlquery.SelectColumn(searchCtrlVM.Column);
            sqlquery.AddJoinRange(SearchConfig.Links);
            // The stored term for this same column is left out and the typed term is used instead,
            // so suggestions are limited by the other filters but not by the column's current
            // value.
            sqlquery.AddWhereRange(SearchTerms.Where(st => st.Column.Name != searchCtrlVM.Column.Name || (object)st.Column.Table != (object)searchCtrlVM.Column.Table));
            sqlquery.AddWhere(term);
            sqlquery.AddOrderBy(searchCtrlVM.Column.Name, Sorting.Ascending);
            sqlquery.Distinct = true;
            // Caps the number of suggestions at the column's AutoCompleteMaxResults.
            sqlquery.TopRecords = searchCtrlVM.Column.AutoCompleteMaxResults;
            string res = sqlquery.BuildQuery();
            Console.WriteLine("GetTypeAheadResult " + searchCtrlVM.Column.Name);
            searchCtrlVM.LastQuery = res;
            // A format string, if set, is applied to each value; otherwise the value's ToString is
            // used.
            if (searchCtrlVM.Column.Format.IsNotEmpty())
                foreach (var item in Database.GetEnumerable(res))
                {
                    yield return string.Format(searchCtrlVM.Column.Format, item);
                }
            else
                foreach (var item in Database.GetEnumerable(res))
                {
                    yield return item.ToString();
                }
        }

      
        /// <summary>
        /// Builds the same query as GetTypeAheadResult but with no typed term and no row limit. The
        /// result is meant for GetColumnValueList.
        /// </summary>
        public string GetColumnQuery(SearchColumn searchCol)
        {
            BaseQueryBuilder sqlquery = GetQueryBuilder();
            sqlquery.SelectFromTable(searchCol.Table);
            sqlquery.SelectColumn(searchCol);
            sqlquery.AddJoinRange(SearchConfig.Links);
            sqlquery.AddWhereRange(SearchTerms.Where(st => st.Column.Name != searchCol.Name || (object)st.Column.Table != (object)searchCol.Table));
            sqlquery.AddOrderBy(searchCol.Name, Sorting.Ascending);
            sqlquery.Distinct = true;
            return sqlquery.BuildQuery();
        }

        public IEnumerable<object> GetColumnValueList(string selectClause, SearchColumn searchCol)
        {
            // The list always starts with an empty entry, before any database value.
            yield return "";
            if (searchCol.Format.IsNotEmpty())
                foreach (var item in Database.GetEnumerable(selectClause))
                {
                    yield return string.Format(searchCol.Format, item);
                }
            else if (searchCol.DataTypeString == typeof(string).FullName)
            {
                // String columns without a format pass through PreventSzBug.
                foreach (var item in Database.GetEnumerable(selectClause))
                {
                    yield return PreventSzBug(item.ToString());
                }
            }
            else
            {
                foreach (var item in Database.GetEnumerable(selectClause))
                {
                    yield return item.ToString();
                }
            }
        }

        private BaseQueryBuilder GetQueryBuilder()
        {
            switch (DatabaseType)
            {
                case IGis.TableType.SQLServer:
                    return new SqlQueryBuilder();
                case IGis.TableType.Oracle:
                    return new OraQueryBuilder();
                case IGis.TableType.PostGis:
                    return new PgQueryBuilder();
                default:
                    return null;
            }
        }

        /// <summary>
        /// Adds a trailing space to a string that ends in ß, so "Fuß" becomes "Fuß " and other
        /// strings stay the same.
        /// </summary>
        private string PreventSzBug(string value)
        {
            return value.EndsWith("ß") ? value +" " : value;
        }
    }
}
