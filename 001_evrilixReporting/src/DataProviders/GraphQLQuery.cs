/*
 * Describes one GraphQL query by name, target object and argument list, and renders the arguments
 * as the parenthesised part of a GraphQL field call.
 */
using System.Collections.Generic;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
    internal class GraphQLQuery
    {
        public string Name { get; set; }
        public string Object { get; set; }
        public List<GraphQLQueryArgument> Arguments { get; private set; } = new List<GraphQLQueryArgument>();

        /// <summary>
        /// Example: arguments id and name with values 5 and "x" give (id:5,name:"x"), the trailing
        /// comma being replaced by the closing parenthesis; no arguments give an empty string, and
        /// a non-null value replaces every argument's own value.
        /// </summary>
        internal string GenerateQueryArguments(object value = null)
        {
            var builder = new StringBuilder();
            if (this.Arguments.Count > 0)
            {
                builder.Append('(');
                foreach (var argument in this.Arguments)
                {
                    builder.Append(argument.Name);
                    builder.Append(':');
                    builder.Append(value ?? argument.Value);
                    builder.Append(',');
                }
                builder.Replace(',', ')', builder.Length - 1, 1);
            }
            return builder.ToString();
        }
    }
}
