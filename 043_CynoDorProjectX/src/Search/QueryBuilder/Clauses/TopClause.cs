using CynoDor.ProjectX.Search.QueryBuilder.Enums;

namespace CynoDor.ProjectX.Search.QueryBuilder.Clauses
{
    /// <summary>
    /// A class to capture the default Top x clause for a query
    /// </summary>
    public class TopClause
    {
        public int Quantity;
        public TopUnit Unit;

        /// <summary>
        /// Initializes a new instance of the <see cref="TopClause"/> class
        /// with the default unit (Records)
        /// </summary>
        /// <param name="nr">The quantity.</param>
        public TopClause(int nr)
        {
            Quantity = nr;
            Unit = TopUnit.Records;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TopClause"/> class
        /// with the specified unit
        /// </summary>
        /// <param name="nr">The quantity.</param>
        /// <param name="aUnit">The unit.</param>
        public TopClause(int nr, TopUnit aUnit)
        {
            Quantity = nr;
            Unit = aUnit;
        }
    }
}
