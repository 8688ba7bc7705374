using System.Collections.Generic;
using CynoDor.ProjectX.Search.QueryBuilder.Clauses;

namespace CynoDor.ProjectX.Search.QueryBuilder
{
    /// <summary>
    /// The Where statement: a list of levels; the clauses of one level are joined with AND,
    /// the levels with OR
    /// </summary>
    public class WhereStatement : List<List<WhereClause>>
    {
        /// <summary>
        /// The number of levels
        /// </summary>
        public int ClauseLevels => Count;

        /// <summary>
        /// Adds a clause to the first level
        /// </summary>
        public void Add(WhereClause clause)
        {
            Add(clause, 1);
        }

        /// <summary>
        /// Adds a clause to the given level (1-based); missing levels are created
        /// </summary>
        public void Add(WhereClause clause, int level)
        {
            while (Count < level)
                Add(new List<WhereClause>());
            this[level - 1].Add(clause);
        }
    }
}
