using CynoDor.ProjectX.Search.QueryBuilder.Enums;

namespace CynoDor.ProjectX.Search.QueryBuilder.Clauses
{
    /// <summary>
    /// A class to capture the default Order By clauses for a query
    /// </summary>
    public class OrderByClause
    {
        public readonly string FieldName;
		public readonly Sorting SortOrder;

        /// <summary>
        /// Initializes a new instance of the <see cref="OrderByClause"/> class
        /// with the default sort order (Ascending)
        /// </summary>
        /// <param name="field">The FIELD.</param>
        public OrderByClause(string field)
        {
            FieldName = field;
            SortOrder = Sorting.Ascending;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OrderByClause"/> class
        /// with the specified sort order
        /// </summary>
        /// <param name="field">The FIELD.</param>
        /// <param name="order">The ORDER.</param>
        public OrderByClause(string field, Sorting order)
        {
            FieldName = field;
            SortOrder = order;
        }
    }
}
