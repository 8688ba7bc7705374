/*
 * Turns the query state inherited from BaseQueryBuilder into one SQL Server SELECT string,
 * including an optional TOP limit. BuildQuery appends DISTINCT, TOP, the column list, FROM with
 * joins, WHERE, GROUP BY, HAVING and ORDER BY in that order. Join conditions and filters are
 * rendered by CreateComparisonClause. That method bracket-quotes identifiers through HandleNames
 * and inlines values as literals through FormatSqlValue. BuildWhereStatement is shared by WHERE
 * and HAVING.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Dynamic;
using CynoDor.ProjectX.Search.QueryBuilder.Clauses;
using CynoDor.ProjectX.Search.QueryBuilder.Enums;
using CynoDor.Project.Management.Shared.Types.Search;

namespace CynoDor.ProjectX.Search.QueryBuilder.SqlServer
{
    /// <summary>
    /// SQL Server dialect: identifiers are bracket-quoted, TOP limits rows and spatial tests call
    /// geometry methods such as STIntersects.
    /// </summary>
    public class SqlQueryBuilder : BaseQueryBuilder
    {
        public override string BuildQuery()
        {
            // Each later clause begins with a space so no two pieces are glued together.
            StringBuilder sb = new StringBuilder(@"SELECT ");

            if (Distinct)
                sb.Append("DISTINCT ");

            // TOP is left out only for 100 PERCENT, which is treated as no limit. Quantity 10 with
            // Records gives TOP 10, Quantity 25 with Percent gives TOP 25 PERCENT, and Quantity
            // 100 with Records still gives TOP 100.
            if (TopClause.Quantity != 100 || TopClause.Unit != TopUnit.Percent)
            {
                sb.Append(string.Format("TOP {0} ", TopClause.Quantity));

                if (TopClause.Unit == TopUnit.Percent)
                {
                    sb.Append("PERCENT ");
                }
            }

            // select
            if (SelectedColumns.Count == 0) // no specific column selectd
            {
                // With no columns chosen and exactly one table, the star is qualified by that
                // table, e.g. [Orders].*; otherwise a bare * is written.
                if (SelectedTables.Count == 1)
                    sb.Append(HandleNames(SelectedTables.First().Name) + ".");
                sb.Append("*");
            }
            else
            {
                // Columns are qualified by table name only, never schema, so they must match how
                // the tables appear in FROM.
                sb.Append(SelectedColumns.Select(col => HandleNames(col.Table.Name, col.Name)).ToList().Join(","));
                sb.Append(" ");
            }

            // tables and join
            sb.Append(" FROM ");
			
            // With no joins, or at most one required table, SelectedTables are listed with commas;
            // otherwise only the join chain forms the FROM part.
            if (!Joins.Any() || GetRequiredTables().Count <= 1)
            {
                if (SelectedTables.Any())
                    sb.Append(SelectedTables.Select(t => HandleNames(t.Schema, t.Name)).ToList().Join(",") + " ");
            }
            else
            {
                // The first join's source table opens the chain, and each join appends its target,
                // so a later join's source must already appear earlier.
                sb.Append(" " + Joins.Select(j => HandleNames(j.SourceTable.Schema, j.SourceTable.Name)).First() + " ");
				
                foreach (var join in Joins)
                {
					string commandJoin = "";
                    switch (join.JoinType)
                    {
                        case LinkType.JOIN:
                        // JOIN and InnerJoin share INNER JOIN; OuterJoin becomes FULL OUTER JOIN.
                        case LinkType.InnerJoin:  commandJoin = "INNER JOIN"; break;
                        case LinkType.OuterJoin:  commandJoin = "FULL OUTER JOIN"; break;
                        case LinkType.LeftJoin:   commandJoin = "LEFT JOIN"; break;
                        case LinkType.RightJoin:  commandJoin = "RIGHT JOIN"; break;
                    }
                    commandJoin = commandJoin + " " + HandleNames(join.TargetTable.Schema, join.TargetTable.Name) + " ON ";
                    // Wrapping the target column in SqlLiteral makes FormatSqlValue insert it as
                    // an identifier rather than a quoted string, giving e.g. [Orders].[CustomerId]
                    // = [Customers].[Id].
                    commandJoin = commandJoin + CreateComparisonClause(new SearchColumn(join.SourceColumn, join.SourceTable), join.ComparisonOperator, new SqlLiteral(HandleNames(join.TargetTable.Name, join.TargetColumn)));
                    sb.Append(commandJoin + " ");
                }
            }

            // where statement
            if (WhereStatement.ClauseLevels > 0)
            {
                // WHERE appears only when at least one clause level exists.
                sb.Append(" WHERE " + BuildWhereStatement(WhereStatement) + " ");
            }


            // group by
            if (GroupByColumns.Count > 0)
            {
                // GroupByColumns are written as they are, not through HandleNames.
                sb.Append(" GROUP BY " + GroupByColumns.Join(",") + " ");
            }

            // having
            if (Having.ClauseLevels > 0)
            {
                // A HAVING without any GROUP BY column throws, so no query text is produced.
                if (GroupByColumns.Count == 0)
                {
                    throw new Exception("Having statement was set without Group By");
                }
                sb.Append(" HAVING " + BuildWhereStatement(Having) + " ");
            }

            // order by
            if (OrderByStatement.Count > 0)
            {
                sb.Append(" ORDER BY ");
                List<string> lstOrderClause = new List<string>();
                foreach (var order in OrderByStatement)
                {
                    switch (order.SortOrder)
                    {
                        // FieldName goes to HandleNames as a single part and is bracketed as one
                        // identifier.
                        case Sorting.Ascending: lstOrderClause.Add(HandleNames(order.FieldName) + " ASC"); break;
                        case Sorting.Descending: lstOrderClause.Add(HandleNames(order.FieldName) + " DESC"); break;
                    }
                }
                sb.Append(lstOrderClause.ToArray().Join(",") + " ");
            }

            string qry = sb.ToString();

            return qry;
        }

        public override string WildCardAny
        {
            get { return "%"; }
        }

        public override string WildCardSingle
        {
            get { return "_"; }
        }

        ///<summary>
        ///Creates the SQL string for the Where statement
        ///Outer list will be combined by OR
        ///Inner lists will be combined by AND
        /// </summary>
        public string BuildWhereStatement(WhereStatement whereStatement)
        {
            // Example: a level with A and B, B carrying an Or sub clause C, plus a level with only
            // D, yields ((A) AND (B OR C)) OR (D).
            List<string> strStmnt = new List<string>(); // this list will be combined by OR
            foreach (var outerClause in whereStatement)
            {
                List<string> strOuterLvl = new List<string>(); // these strings will be combined by AND
                foreach (var innerClause in outerClause)
                {
                    string strInnerClause = CreateComparisonClause(innerClause.Column, innerClause.ComparisonOperator, innerClause.Value);

                    // Each sub clause reuses the parent's column with its own operator and value,
                    // chained by AND or OR inside the parent's brackets.
                    foreach (var subClause in innerClause.SubClauses)
                    {
                        switch (subClause.LogicOperator)
                        {
                            case LogicOperator.And: strInnerClause += " AND "; break;
                            case LogicOperator.Or: strInnerClause += " OR "; break;
                        }

                        strInnerClause += CreateComparisonClause(innerClause.Column, subClause.ComparisonOperator,
                                                                 subClause.Value);
                    }

                    strOuterLvl.Add("(" + strInnerClause + ")");
                }
                // Only levels with more than one clause are bracketed, keeping each AND group
                // together beside the OR between levels.
                strStmnt.Add(outerClause.Count > 1 ? "(" + strOuterLvl.Join(" AND ") + ")" : strOuterLvl.Join(" AND "));
            }
            return strStmnt.Join(" OR ");
        }

        #region Handle comparisons

        /// <summary>
        /// Creates the string representing the comparison of one value to another.
        /// </summary>
        /// <param name="column">The column to be compared</param>
        /// <param name="comparisonOperator">The ComparisonType enum value to use in the comparison</param>
        /// <param name="value">The value to be compared with the column</param>
        /// <returns></returns>
        static string CreateComparisonClause(ColumnBase column, ComparisonType comparisonOperator, object value)
        {
			string col = HandleNames(column.Table.Name, column.Name);
			
			string resString = "";
			
			// Both null and DBNull lead to the IS NULL branch; every other value is formatted by
			// FormatSqlValue.
			if (value != null && value != DBNull.Value)
			{
				switch (comparisonOperator)
				{
					case ComparisonType.Equals:              resString = col + " = "    + FormatSqlValue(value); break;
					case ComparisonType.NotEquals:           resString = col + " <> "   + FormatSqlValue(value); break;
					case ComparisonType.GreaterThen:          resString = col + " > "    + FormatSqlValue(value); break;
					case ComparisonType.GreaterOrEquals: resString = col + " >= "   + FormatSqlValue(value); break;
					case ComparisonType.LessThen:             resString = col + " < "    + FormatSqlValue(value); break;
					case ComparisonType.LessOrEquals:    resString = col + " <= "   + FormatSqlValue(value); break;
					case ComparisonType.Like:                 resString = col + " LIKE "     + FormatSqlValue(value); break;
					case ComparisonType.NotLike:              resString = "NOT " + col + " LIKE " + FormatSqlValue(value); break;
					// A List value expands into comma-separated literals, e.g. a list of 1 and 2
					// gives IN (1, 2).
					case ComparisonType.In:                   resString = col + " IN ("  + FormatSqlValue(value) + ")"; break;
					// Spatial operators call the matching geometry method on the column and
					// compare the result with 1. A SqlLiteral value is inserted verbatim; a string
					// value becomes a quoted literal.
					case ComparisonType.Intersects:           resString = col + ".STIntersects(" + FormatSqlValue(value) + ") = 1"; break;
					case ComparisonType.Overlaps:             resString = col + ".STOverlaps(" + FormatSqlValue(value) + ") = 1"; break;	
					case ComparisonType.Contains:             resString = col + ".STContains(" + FormatSqlValue(value) + ") = 1"; break;	
					case ComparisonType.Within:               resString = col + ".STWithin(" + FormatSqlValue(value) + ") = 1"; break;	
				}
			}
			else
			{
				// For a null value only Equals and NotEquals are allowed; any other operator
				// throws with its name in the message.
				if (comparisonOperator != ComparisonType.Equals && comparisonOperator != ComparisonType.NotEquals)
				{
					throw new Exception(string.Format("Cannot use comparison operator {0} for NULL values.",comparisonOperator));
				}
				switch (comparisonOperator)
				{
					case ComparisonType.Equals:              resString = col + " IS NULL"; break;
					// NotEquals with null yields NOT col IS NULL, equivalent to IS NOT NULL.
					case ComparisonType.NotEquals:           resString = "NOT " + col + " IS NULL"; break;
				}
			}

            return resString;
        }

        static string FormatSqlValue(object someValue)
        {
            string strVal;

            if (someValue == null)
                strVal = "NULL";
            else
            {
                // The case is picked by the runtime type's short Name, and the resulting literal
                // is inlined into the SQL text.
                var typeName = someValue.GetType().Name;
                switch (typeName)
                {
                    // Apostrophes are doubled, e.g. it's becomes 'it''s'.
                    case "String": strVal = "'" + ((string)someValue).Replace("'", "''") + "'"; break;
                    // DateTime becomes a quoted 'yyyy-MM-dd HH:mm:ss' string with no fractional
                    // seconds, and SQL Server converts it to a date.
                    case "DateTime": strVal = string.Format("'{0:yyyy-MM-dd HH:mm:ss}'", (DateTime)someValue); break;
                    case "DBNull": strVal = "NULL"; break;
                    case "Boolean": strVal = (Convert.ToBoolean(someValue) ? "1" : "0"); break;
                    // en-US keeps '.' as the decimal separator whatever the current culture, so
                    // 2.75 stays 2.75.
                    case "Decimal": strVal = Convert.ToDecimal(someValue).ToString(new System.Globalization.CultureInfo("en-US")); break;
                    case "Double": strVal = Convert.ToDouble(someValue).ToString(new System.Globalization.CultureInfo("en-US")); break;
                    case "SqlLiteral": strVal = ((SqlLiteral)someValue).Value; break;
                    // Every generic List<T> has the runtime Name List`1; its items are formatted
                    // one by one and joined with a comma and space.
                    case "List`1": strVal = ((System.Collections.IEnumerable)someValue).Cast<object>().Select(li => FormatSqlValue(li)).ToArray().Cast<object>().ToArray().Join(", "); break;
                    default: // anything else will be added as value (covers int)
                        // An int such as 42 is written as 42; any other type uses its ToString
                        // text.
                        strVal = someValue.ToString();
                        break;
                }
            }

            return strVal;
        }

        static string HandleNames(params string[] values)
        {
            // Parts failing IsNotEmpty are skipped, so an empty schema leaves only the table; each
            // kept part goes through Quote with square brackets before being joined with dots.
            return
                values.Where(v => v.IsNotEmpty())
                      .Select(v => v.Quote("[", "]"))
                      .ToList()
                      .Join(".");
        }

        #endregion
    }

}
