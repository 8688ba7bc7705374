using System.Collections.Generic;
using System.Linq;
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.ProjectX.Search.QueryBuilder.Clauses;
using CynoDor.ProjectX.Search.QueryBuilder.Enums;

namespace CynoDor.ProjectX.Search.QueryBuilder
{
    /// <summary>
    /// Collects the parts of a SELECT query (tables, columns, joins, where, group by, having,
    /// order by, top); the DBMS specific builders write the query text
    /// </summary>
    public abstract class BaseQueryBuilder
    {
        #region Properties

        public bool Distinct { get; set; }
        public List<TableBase> SelectedTables { get; } = new List<TableBase>();
        public List<ColumnBase> SelectedColumns { get; } = new List<ColumnBase>();
        public List<JoinClause> Joins { get; } = new List<JoinClause>();
        public WhereStatement WhereStatement { get; set; } = new WhereStatement();
        public WhereStatement Having { get; set; } = new WhereStatement();
        public List<string> GroupByColumns { get; } = new List<string>();
        public List<OrderByClause> OrderByStatement { get; } = new List<OrderByClause>();

        /// <summary>
        /// The default (100 percent) means: no limit
        /// </summary>
        public TopClause TopClause { get; set; } = new TopClause(100, TopUnit.Percent);

        /// <summary>
        /// Limits the query to the given number of records
        /// </summary>
        public int TopRecords
        {
            get { return TopClause.Quantity; }
            set { TopClause = new TopClause(value, TopUnit.Records); }
        }

        /// <summary>
        /// Wildcard for any number of characters (LIKE)
        /// </summary>
        public abstract string WildCardAny { get; }

        /// <summary>
        /// Wildcard for a single character (LIKE)
        /// </summary>
        public abstract string WildCardSingle { get; }

        #endregion

        #region Methods

        public void SelectFromTable(TableBase table)
        {
            SelectedTables.Clear();
            SelectedTables.Add(table);
        }

        public void SelectColumn(ColumnBase column)
        {
            SelectedColumns.Clear();
            SelectedColumns.Add(column);
        }

        public void SelectColumns(IEnumerable<ColumnBase> columns)
        {
            SelectedColumns.Clear();
            SelectedColumns.AddRange(columns);
        }

        public void AddJoinRange(IEnumerable<JoinClause> joins)
        {
            Joins.AddRange(joins);
        }

        public void AddWhere(WhereClause clause)
        {
            WhereStatement.Add(clause);
        }

        public void AddWhereRange(IEnumerable<WhereClause> clauses)
        {
            foreach (var clause in clauses)
                AddWhere(clause);
        }

        public void AddOrderBy(string field, Sorting order)
        {
            OrderByStatement.Add(new OrderByClause(field, order));
        }

        /// <summary>
        /// The tables the query reads: the selected tables and those of the selected columns and
        /// of the where clauses (the joins are written only when more than one is needed)
        /// </summary>
        public List<TableBase> GetRequiredTables()
        {
            return SelectedTables
                .Concat(SelectedColumns.Select(c => c.Table))
                .Concat(WhereStatement.SelectMany(l => l).Select(w => w.Column.Table))
                .Where(t => t != null).Distinct().ToList();
        }

        /// <summary>
        /// Creates the query text
        /// </summary>
        public abstract string BuildQuery();

        #endregion
    }
}
