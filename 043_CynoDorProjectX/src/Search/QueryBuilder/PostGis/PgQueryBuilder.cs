/*
 * Turns the clause collections inherited from BaseQueryBuilder (columns, tables, joins, where,
 * group by, having and order by) into one PostgreSQL SELECT string. BuildQuery appends the clauses
 * in SQL order and uses BuildWhereStatement for WHERE and HAVING. Both reach
 * CreateComparisonClause, which quotes identifiers through HandleNames and turns values into
 * literals through FormatSqlValue. Values are written into the SQL text itself as literals, not
 * passed as parameters.
 */
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.ProjectX.Search.QueryBuilder.Clauses;
using CynoDor.ProjectX.Search.QueryBuilder.Enums;
using CynoDor.Shared;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace CynoDor.ProjectX.Search.QueryBuilder.PostGis
{
    public class PgQueryBuilder : BaseQueryBuilder
    {
        /// <summary>
        /// Erstellt eine SQL Abfrage
        /// </summary>
        public override string BuildQuery()
        {
            //Abfrage-Start
            var sbQuery = new StringBuilder("SELECT ");

            //Distinct?
            if (Distinct)
                sbQuery.Append("DISTINCT ");

            //Spalten
            if (SelectedColumns.Count == 0)
            {
                //Für den Fall, dass genau 1 Tabelle in FromStatement ist, dann können Wildcards genutzt werden
                if (SelectedTables.Count == 1)
                    sbQuery.Append(HandleNames(SelectedTables.First().Name) + ".");

                // With no selected columns the query selects all columns, prefixed with the table
                // name when exactly one table is selected, as in "roads".*.
                sbQuery.Append("*"); //Alle Spalten
            }
            else
                //Alle benötigten Spalten
                sbQuery.Append(SelectedColumns.Select(col => HandleNames(col.Table.Name, col.Name)).ToList().Join(",") + " ");

            //Von
            sbQuery.Append(" FROM ");

            // Without joins, or when at most one table is required, the selected tables are listed
            // with commas, which makes a cross join when there are several.
            if (!Joins.Any() || GetRequiredTables().Count <= 1)
            {
                //Auflistung von Tabellen auf die Abfragekriterien zutreffen (bei Cross Joins etwa)
                if (SelectedTables.Any())
                    sbQuery.Append(SelectedTables.Select(t => HandleNames(t.Schema, t.Name)).ToList().Join(",") + " ");
            }
            else
            {
                //Wir starten mit der ersten Tabelle der ersten Join-Klausel
                sbQuery.Append(" " + Joins.Select(j => HandleNames(j.SourceTable.Schema, j.SourceTable.Name)).First() + " ");

                //Join Bedingungen: 
                foreach (JoinClause jc in Joins)
                {
                    // Each join adds its type keyword, its target table and an ON condition. A
                    // join type without a case leaves the keyword empty.
                    string sqlQueryPart = "";
                    switch (jc.JoinType)
                    {
                        case LinkType.JOIN:
                        case LinkType.InnerJoin:
                            sqlQueryPart = "INNER JOIN";
                            break;
                        case LinkType.OuterJoin:
                            sqlQueryPart = "FULL OUTER JOIN";
                            break;
                        case LinkType.LeftJoin:
                            sqlQueryPart = "LEFT JOIN";
                            break;
                        case LinkType.RightJoin:
                            sqlQueryPart = "RIGHT JOIN";
                            break;
                    }

                    sqlQueryPart += " " + HandleNames(jc.TargetTable.Schema, jc.TargetTable.Name) + " ON ";
                    // The target column is wrapped in SqlLiteral so that FormatSqlValue copies the
                    // quoted identifier unchanged instead of turning it into a string literal.
                    sqlQueryPart += CreateComparisonClause(new SearchColumn(jc.SourceColumn, jc.SourceTable), jc.ComparisonOperator, new SqlLiteral(HandleNames(jc.TargetTable.Name, jc.TargetColumn)));
                    
                    sbQuery.Append(sqlQueryPart + " ");
                }
            }

            //Where Clause
            if (WhereStatement.ClauseLevels > 0)
            {
                // WHERE is written only when the statement has at least one clause level.
                sbQuery.Append(" WHERE " + BuildWhereStatement(WhereStatement) + " ");
            }

            //GroupBy-Clause
            if (GroupByColumns.Count > 0)
            {
                sbQuery.Append(" GROUP BY " + GroupByColumns.Join(",") + " ");
            }

            if (Having.ClauseLevels > 0)
            {
                if (GroupByColumns.Count == 0)
                {
                    // HAVING is only allowed together with GROUP BY; otherwise building the query
                    // fails.
                    throw new Exception("Having statement was set without Group By");
                }

                sbQuery.Append(" HAVING " + BuildWhereStatement(Having) + " ");
            }

            //OrderBy
            if (OrderByStatement.Count > 0)
            {
                sbQuery.Append(" ORDER BY ");
                // Each order clause uses its field name alone as the identifier. Sort orders other
                // than ascending and descending add nothing.
                List<string> l = new List<string>();
                foreach (var oClause in OrderByStatement)
                {
                    switch (oClause.SortOrder)
                    {
                        case Sorting.Ascending:
                            l.Add(HandleNames(oClause.FieldName) + " ASC");
                            break;
                        case Sorting.Descending:
                            l.Add(HandleNames(oClause.FieldName) + " DESC");
                            break;
                    }
                }
                sbQuery.Append(l.ToArray().Join(",") + " ");
            }

            string sqlQuery = sbQuery.ToString();

            return sqlQuery;
        }

        /// <summary>
        /// Gibt den Wert für Wildcards zurück!
        /// </summary>
        public override string WildCardAny
        {
            get { return "%"; }
        }

        /// <summary>
        /// Gibt den Wert für Wildcards zurück!
        /// </summary>
        public override string WildCardSingle
        {
            get { return "_"; }
        }

        /// <summary>
        /// Clauses inside one level are joined with AND, and the levels are joined with OR. For
        /// example, levels [a=1, b=2] and [c=3] give ((a = 1) AND (b = 2)) OR (c = 3), with the
        /// column names quoted.
        /// </summary>
        public string BuildWhereStatement(WhereStatement whereStatement)
        {
            List<string> l1 = new List<string>();

            foreach (List<WhereClause> andClause in whereStatement)
            {
                List<string> l2 = new List<string>();

                foreach (WhereClause orClause in andClause)
                {
                    //Definiere die Basisklausel
                    string subPart = CreateComparisonClause(orClause.Column, orClause.ComparisonOperator, orClause.Value);

                    //Füge die Unterklausel hinzu (OR / AND)
                    foreach (WhereClause.SubClause subClause in orClause.SubClauses)
                    {
                        //Suche den logischen Operator
                        switch (subClause.LogicOperator)
                        {
                            case LogicOperator.And:
                                subPart += " AND ";
                                break;
                            case LogicOperator.Or:
                                subPart += " OR ";
                                break;
                        }

                        // A sub-clause reuses the parent clause's column with its own operator and
                        // value, and is chained after the base comparison inside the same
                        // parentheses.
                        subPart += CreateComparisonClause(orClause.Column, subClause.ComparisonOperator, subClause.Value);
                    }

                    l2.Add("(" + subPart + ")");
                }

                // A level is wrapped in parentheses only when it holds more than one clause, so
                // its AND group stays together against the OR between levels.
                l1.Add(andClause.Count > 1 ? "(" + l2.Join(" AND ") + ")" : l2.Join(" AND "));
            }

            return l1.Join(" OR ");
        }

        private static string CreateComparisonClause(ColumnBase column, ComparisonType comparisonOperator, object value)
        {
            // Columns are qualified by table name only, without the schema.
            string col = HandleNames(column.Table.Name, column.Name);
            string whereStr = "";

            // null and DBNull both take the NULL branch below, where only Equals and NotEquals are
            // allowed.
            if (value != null && value != DBNull.Value)
            {
                switch (comparisonOperator)
                {
                    case ComparisonType.Equals:
                        whereStr = col + " = " + FormatSqlValue(value);
                        break;

                    case ComparisonType.NotEquals:
                        whereStr = col + " <> " + FormatSqlValue(value);
                        break;

                    case ComparisonType.GreaterThen:
                        whereStr = col + " > " + FormatSqlValue(value);
                        break;

                    case ComparisonType.GreaterOrEquals:
                        whereStr = col + " >= " + FormatSqlValue(value);
                        break;

                    case ComparisonType.LessThen:
                        whereStr = col + " < " + FormatSqlValue(value);
                        break;

                    case ComparisonType.LessOrEquals:
                        whereStr = col + " <= " + FormatSqlValue(value);
                        break;

                    case ComparisonType.Like:
                        whereStr = col + " LIKE " + FormatSqlValue(value);
                        break;

                    case ComparisonType.NotLike:
                        whereStr = "NOT " + col + " LIKE " + FormatSqlValue(value);
                        break;

                    case ComparisonType.In:
                        // The value is expected to be a list. List {1, "a"} gives IN (1,
                        // E'a').
                        whereStr = col + " IN (" + FormatSqlValue(value) + ")";
                        break;

                    // Spacial Clauses
                    case ComparisonType.Intersects:
                        // Each spatial function's result is compared with the literal 'TRUE'.
                        whereStr = "ST_Intersects(" + col + ", " + FormatSqlValue(value) + ") = 'TRUE'";
                        break;

                    case ComparisonType.Overlaps:
                        whereStr = "ST_Overlaps(" + col + ", " + FormatSqlValue(value) + ") = 'TRUE'";
                        break;

                    case ComparisonType.Contains:
                        whereStr = "ST_Contains(" + col + ", " + FormatSqlValue(value) + ") = 'TRUE'";
                        break;

                    case ComparisonType.Within:
                        whereStr = "ST_Within(" + col + ", " + FormatSqlValue(value) + ") = 'TRUE'";
                        break;
                    
                }
            }
            else
            {
                if (!(comparisonOperator == ComparisonType.Equals || comparisonOperator == ComparisonType.NotEquals))
                {
                    throw new Exception("Cannot use comparison operator " + comparisonOperator + " for NULL values.");
                }

                switch (comparisonOperator)
                {
                    case ComparisonType.Equals:
                        whereStr = col + " IS NULL";
                        break;

                    case ComparisonType.NotEquals:
                        // NotEquals with a null value becomes NOT "t"."c" IS NULL.
                        whereStr = "NOT " + col + " IS NULL";
                        break;
                }
            }

            return whereStr;
        }

        private static string FormatSqlValue(object someValue)
        {
            if (someValue == null) 
                return "NULL";

            // The switch matches on the short type name only. "List`1" matches any List<T>, and
            // its items are formatted one by one.
            switch (someValue.GetType().Name)
            {
                case "String":
                    // The E'' form is PostgreSQL escape-string syntax, where backslash is an
                    // escape character. Backslashes are therefore doubled and single quotes
                    // doubled, so O'Brien\x becomes E'O''Brien\\x'.
                    return "E'" + ((string)someValue).Replace("\\", "\\\\").Replace("'", "''") + "'";
                case "DateTime":
                    // Only whole seconds are kept; any fractional part of the DateTime is dropped.
                    return $"to_timestamp('{((DateTime)someValue):yyyy-MM-dd HH:mm:ss}', 'YYYY-MM-DD HH24:MI:SS')::timestamp";
                case "DBNull":
                    return "NULL";
                case "Boolean":
                    return Convert.ToBoolean(someValue) ? "TRUE" : "FALSE";
                case "Decimal":
                    // en-US keeps a point as the decimal separator, so 3.5 stays "3.5" rather than
                    // "3,5" under a German culture.
                    return Convert.ToDecimal(someValue).ToString(new CultureInfo("en-US"));
                case "Double":
                    return Convert.ToDouble(someValue).ToString(new CultureInfo("en-US"));
                case "SqlLiteral":
                    return ((SqlLiteral)someValue).Value;
                case "List`1":
                    // Each item goes back through FormatSqlValue, and the results are joined with
                    // ", " for use inside IN (...).
                    return (((IEnumerable)someValue).Cast<object>().Select(li => FormatSqlValue(li)) as IEnumerable).Cast<object>().ToArray().Join(", ");
                default:
                    // Other types, such as integers, are written with their own ToString output.
                    return someValue.ToString();
            }
        }

        private static string HandleNames(params string[] values)
        {
            // Each non-empty part is passed to Quote with a double-quote character and the parts
            // are joined with dots. An empty schema therefore drops out instead of leaving a
            // leading dot.
            return values.Where(v => v.IsNotEmpty()).Select(v => v.Quote("\"")).ToList().Join(".");
        }
    }
}
