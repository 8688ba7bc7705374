using System.Collections.Generic;
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.ProjectX.Search.QueryBuilder.Enums;

namespace CynoDor.ProjectX.Search.QueryBuilder.Clauses
{
    /// <summary>
    /// A class to capture a Where clause: a column compared with a value, optionally followed by
    /// further comparisons of the same column (sub clauses, joined with AND / OR)
    /// </summary>
    public class WhereClause
    {
        /// <summary>
        /// A further comparison of the clause's column
        /// </summary>
        public struct SubClause
        {
            public LogicOperator LogicOperator;
            public ComparisonType ComparisonOperator;
            public object Value;

            public SubClause(LogicOperator logic, ComparisonType compareOperator, object compareValue)
            {
                LogicOperator = logic;
                ComparisonOperator = compareOperator;
                Value = compareValue;
            }
        }

        public ColumnBase Column { get; set; }
        public ComparisonType ComparisonOperator { get; set; }
        public object Value { get; set; }
        public List<SubClause> SubClauses { get; } = new List<SubClause>();

        /// <summary>
        /// Initializes a new instance of the <see cref="WhereClause"/> class
        /// </summary>
        /// <param name="column">The column.</param>
        /// <param name="compareOperator">The comparison operator.</param>
        /// <param name="compareValue">The value.</param>
        public WhereClause(ColumnBase column, ComparisonType compareOperator, object compareValue)
        {
            Column = column;
            ComparisonOperator = compareOperator;
            Value = compareValue;
        }

        /// <summary>
        /// Adds a comparison of the same column
        /// </summary>
        public void AddClause(LogicOperator logic, ComparisonType compareOperator, object compareValue)
        {
            SubClauses.Add(new SubClause(logic, compareOperator, compareValue));
        }

        /// <summary>
        /// Adds the comparison of another clause (of the same column) with its operator and value
        /// </summary>
        public void AddClause(LogicOperator logic, WhereClause clause)
        {
            AddClause(logic, clause.ComparisonOperator, clause.Value);
        }

        public override string ToString()
        {
            return $"{Column?.Name} {ComparisonOperator} {Value}";
        }
    }
}
