/*
 * Maps EDM primitive type names to CLR types, gives design-time defaults for them, converts JSON
 * values to a column's CLR type, and writes key values as OData filter literals. GetClrDataType is
 * the single lookup that the default and conversion paths build on, and ModifyFilterValueForType
 * picks the literal form from a schema row's column type.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Xml;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>Type and text helpers for the OData and SharePoint providers (EDM primitive types).</summary>
    internal static class ODataHelpers
    {
        /// <summary>
        /// Lookup is case-sensitive. DateTimeOffset and Date map to DateTime, the three time types
        /// map to TimeSpan, and Binary and Stream map to byte[].
        /// </summary>
        private static readonly Dictionary<string, Type> _edmTypes = new Dictionary<string, Type>
        {
            { "Edm.String", typeof(string) },
            { "Edm.Boolean", typeof(bool) },
            { "Edm.Byte", typeof(byte) },
            { "Edm.SByte", typeof(sbyte) },
            { "Edm.Int16", typeof(short) },
            { "Edm.Int32", typeof(int) },
            { "Edm.Int64", typeof(long) },
            { "Edm.Single", typeof(float) },
            { "Edm.Double", typeof(double) },
            { "Edm.Decimal", typeof(decimal) },
            { "Edm.DateTime", typeof(DateTime) },
            { "Edm.DateTimeOffset", typeof(DateTime) },
            { "Edm.Date", typeof(DateTime) },
            { "Edm.Time", typeof(TimeSpan) },
            { "Edm.TimeOfDay", typeof(TimeSpan) },
            { "Edm.Duration", typeof(TimeSpan) },
            { "Edm.Guid", typeof(Guid) },
            { "Edm.Binary", typeof(byte[]) },
            { "Edm.Stream", typeof(byte[]) },
        };

        /// <summary>
        /// Matches only the hyphenated 8-4-4-4-12 form, without braces.
        /// </summary>
        private static readonly Regex _guidPattern = new Regex("^[0-9a-fA-F]{8}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{12}$");
        /// <summary>
        /// Matches "/Date(ms)/" with an optional "+hhmm" or "-hhmm" suffix; group 1 is the
        /// millisecond count.
        /// </summary>
        private static readonly Regex _legacyJsonDate = new Regex(@"^/Date\((-?\d+)([+-]\d{4})?\)/$");

        /// <summary>The CLR type of an EDM primitive type; typeof(object) for complex, collection and unknown types.</summary>
        public static Type GetClrDataType(string edmType)
        {
            // The null check is needed because TryGetValue throws on a null key.
            if (edmType != null && _edmTypes.TryGetValue(edmType, out Type type))
            {
                return type;
            }
            return typeof(object);
        }

        /// <summary>A design-time value for an EDM type; strings get <paramref name="stringDefault"/>.</summary>
        public static object GetDefaultValueForEdmType(string edmType, string stringDefault)
        {
            Type type = GetClrDataType(edmType);
            if (type == typeof(string))
            {
                return stringDefault;
            }
            if (type == typeof(byte[]))
            {
                // byte[] has no parameterless constructor, so it is handled before Activator.
                return new byte[0];
            }
            if (type == typeof(object))
            {
                return null;
            }
            // Value types get their default, for example 0, false, TimeSpan.Zero or Guid.Empty.
            return Activator.CreateInstance(type);
        }

        /// <summary>Converts a JSON array to string[] or a JSON string to the column's CLR type; text that does not fit stays text.</summary>
        public static object ConvertType(object value, Type targetType)
        {
            if (value == null)
            {
                return null;
            }
            if (targetType == typeof(string[]))
            {
                var result = new List<string>();
                // The value must be enumerable; each item becomes its ToString, and null items
                // stay null.
                foreach (object item in (System.Collections.IEnumerable)value)
                {
                    result.Add(item?.ToString());
                }
                return result.ToArray();
            }

            string text = value.ToString();
            try
            {
                if (targetType == typeof(string) || targetType == typeof(object))
                {
                    return text;
                }
                if (targetType == typeof(DateTime))
                {
                    Match legacy = _legacyJsonDate.Match(text);
                    if (legacy.Success)
                    {
                        // Milliseconds since the Unix epoch in UTC; the offset group is ignored.
                        // For example "/Date(86400000)/" gives one day after the epoch.
                        return new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(long.Parse(legacy.Groups[1].Value, CultureInfo.InvariantCulture));
                    }
                    return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
                }
                if (targetType == typeof(TimeSpan))
                {
                    // ISO 8601 durations such as "PT1H30M" go through XmlConvert; text like
                    // "01:30:00" goes through TimeSpan.Parse.
                    return text.StartsWith("P") || text.StartsWith("-P") ? XmlConvert.ToTimeSpan(text) : TimeSpan.Parse(text, CultureInfo.InvariantCulture);
                }
                if (targetType == typeof(Guid))
                {
                    return new Guid(text);
                }
                if (targetType == typeof(byte[]))
                {
                    return Convert.FromBase64String(text);
                }
                // Other targets use invariant culture, so "1.5" parses as a double in every
                // locale.
                return Convert.ChangeType(text, targetType, CultureInfo.InvariantCulture);
            }
            catch (FormatException)
            {
                return text;
            }
            catch (OverflowException)
            {
                return text;
            }
        }

        public static int CountOccurences(string text, char character)
        {
            int count = 0;
            foreach (char c in text)
            {
                if (c == character)
                {
                    count++;
                }
            }
            return count;
        }

        public static bool IsGuid(string text)
        {
            return text != null && _guidPattern.IsMatch(text);
        }

        public static string ListToSeparatedString(string separator, IEnumerable<string> items)
        {
            return string.Join(separator, items);
        }

        /// <summary>Writes a key value as an OData literal of the key column's type (strings quoted, guids and dates typed for OData before v4).</summary>
        public static string ModifyFilterValueForType(ITableRow schemaRow, string value, string keyColumn, int odataVersion)
        {
            // Takes the type of the first column named keyColumn; if none matches, type stays null
            // and the value is returned unchanged.
            Type type = null;
            foreach (ITableColumn column in schemaRow.Columns)
            {
                if (column.ColumnName == keyColumn)
                {
                    type = column.DataType;
                    break;
                }
            }
            if (type == typeof(string))
            {
                // Single quotes are doubled, so O'Brien becomes 'O''Brien'.
                return "'" + value.Replace("'", "''") + "'";
            }
            // Versions below 4 need the typed prefixes; from version 4 on, guids and dates are
            // written bare.
            if (type == typeof(Guid) && odataVersion < 4)
            {
                return "guid'" + value + "'";
            }
            if (type == typeof(DateTime) && odataVersion < 4)
            {
                return "datetime'" + value + "'";
            }
            return value;
        }
    }
}
