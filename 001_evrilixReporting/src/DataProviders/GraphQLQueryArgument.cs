/*
 * Holds one GraphQL query argument and renders its value as GraphQL literal text according to
 * DataType: strings get surrounding double quotes, Float and Int values are normalised to
 * invariant-culture text, and other types pass through as stored. FromTable and ColumnName are
 * carried alongside for callers to set and read.
 */
using System;
using System.Globalization;

namespace evrilix.Reporting.DataProviders
{
    internal class GraphQLQueryArgument
    {
        private object _value;

        public string Name { get; set; }
        public string DataType { get; set; }
        public object Value
        {
            get
            {
                switch (DataType)
                {
                    case "String":
                        // A null or empty value becomes "" (two quote characters); otherwise
                        // quotes are added only where missing, so abc and "abc" both come out as
                        // "abc".
                        var originalValue = _value ?.ToString();
                        // no argument or value, then pass en empty string
                        if (string.IsNullOrEmpty(originalValue))
                            return $"\"{_value}\"";

                        // add quotes to give GraphQL a clue that it is a string
                        if (!originalValue.StartsWith("\""))
                            originalValue = $"\"{originalValue}";

                        if (!originalValue.EndsWith("\""))
                            originalValue += "\"";
                        return originalValue;
                    case "Float":
                    case "Int":
                        // A null number is stored as 0, so this getter changes the field and later
                        // reads also see 0. A value that parses as a decimal in the current
                        // culture comes back as invariant text, for example 3 as "3".
                        if (_value == null)
                            _value = 0;
                        else
                        {
                            // verify if this value can be number                            
                            if (Decimal.TryParse(_value.ToString(), out decimal number))
                                return number.ToString(CultureInfo.InvariantCulture);
                        }
                        // Values that do not parse as decimals are returned unchanged.
                        return _value;
                }
                return _value;
            }
            set
            {
                _value = value;
            }
        }

        public string FromTable { get; set; }
        public string ColumnName { get; set; }
    }
}
