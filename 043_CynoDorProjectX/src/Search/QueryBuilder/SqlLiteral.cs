/*
 * Wraps one string, which the constructor sets and Value can change afterwards.
 */
namespace CynoDor.ProjectX.Search.QueryBuilder
{
    public class SqlLiteral
    {
        public string Value { get; set; }

        public SqlLiteral(string value)
        {
            Value = value;
        }

        public string ToString()
        {
            return Value;
        }
    }
}
