/*
 * Helpers for building and running parameterized commands on ADO.NET connections. They map CLR
 * types to DbType and parse parameter values given as text back into that DbType. They also type
 * SQL Server UDT parameters, open connections, and compose delimited, optionally aliased
 * identifiers. A separate Oracle helper reads values the driver cannot convert directly, falling
 * back from double to text.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
    internal static class DbCommandSetDataProviderHelper
    {
        /// <summary>
        /// Lookup is by exact type, so only the listed types map; enums and every other type fall
        /// back to DbType.Object in DbTypeFromType.
        /// </summary>
        private static readonly Dictionary<Type, DbType> _dbTypes = new Dictionary<Type, DbType>
        {
            { typeof(string), DbType.String },
            { typeof(char), DbType.StringFixedLength },
            { typeof(bool), DbType.Boolean },
            { typeof(byte), DbType.Byte },
            { typeof(sbyte), DbType.SByte },
            { typeof(short), DbType.Int16 },
            { typeof(ushort), DbType.UInt16 },
            { typeof(int), DbType.Int32 },
            { typeof(uint), DbType.UInt32 },
            { typeof(long), DbType.Int64 },
            { typeof(ulong), DbType.UInt64 },
            { typeof(float), DbType.Single },
            { typeof(double), DbType.Double },
            { typeof(decimal), DbType.Decimal },
            { typeof(DateTime), DbType.DateTime },
            { typeof(DateTimeOffset), DbType.DateTimeOffset },
            { typeof(TimeSpan), DbType.Time },
            { typeof(Guid), DbType.Guid },
            { typeof(byte[]), DbType.Binary },
        };

        public static DbType DbTypeFromType(Type type)
        {
            // Unwrapping Nullable lets int? map like int. GetUnderlyingType returns null for a
            // type that is not nullable, hence the fallback to the type itself.
            type = Nullable.GetUnderlyingType(type) ?? type;
            return _dbTypes.TryGetValue(type, out DbType dbType) ? dbType : DbType.Object;
        }

        /// <summary>Converts a parameter value given as text into the parameter's type; text that does not fit stays text.</summary>
        public static object TypedValueFromDbType(DbType dbType, string value)
        {
            try
            {
                // Numbers, dates and times parse with the invariant culture, so "1.5" becomes 1.5
                // for Double whatever the thread culture is. String, StringFixedLength, Binary,
                // Object and any other unlisted DbType reach default and return the text
                // unchanged.
                switch (dbType)
                {
                    case DbType.Boolean: return bool.Parse(value);
                    case DbType.Byte: return byte.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.SByte: return sbyte.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.Int16: return short.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.UInt16: return ushort.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.Int32: return int.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.UInt32: return uint.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.Int64: return long.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.UInt64: return ulong.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.Single: return float.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.Double: return double.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.Decimal:
                    case DbType.Currency:
                    case DbType.VarNumeric: return decimal.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.Date:
                    case DbType.DateTime:
                    case DbType.DateTime2: return DateTime.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.DateTimeOffset: return DateTimeOffset.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.Time: return TimeSpan.Parse(value, CultureInfo.InvariantCulture);
                    case DbType.Guid: return new Guid(value);
                    default: return value;
                }
            }
            catch (Exception ex) when (ex is FormatException || ex is OverflowException || ex is ArgumentNullException)
            {
                // A failed parse returns the original text instead of throwing. For example, Int32
                // with "abc", or Byte with "300", yields the string itself, and a null value comes
                // back as null.
                return value;
            }
        }

        /// <summary>SQL Server CLR types (geography, geometry, hierarchyid) need the parameter typed as UDT.</summary>
        public static void HandleSqlServerUdtParameters(IDbDataParameter parameter, object value)
        {
            // Only values whose type lives in the Microsoft.SqlServer.Types namespace and that are
            // bound to a SqlClient parameter are changed. Null values and parameters of other
            // providers are left untouched.
            Type type = value?.GetType();
            if (type == null || type.Namespace != "Microsoft.SqlServer.Types" || !(parameter is System.Data.SqlClient.SqlParameter sqlParameter))
            {
                return;
            }
            sqlParameter.SqlDbType = SqlDbType.Udt;
            // The UDT name is the CLR type name without its "Sql" prefix, lowercased, so
            // SqlGeography becomes "geography" and SqlHierarchyId becomes "hierarchyid". A name
            // without the prefix is used as it is.
            sqlParameter.UdtTypeName = type.Name.StartsWith("Sql", StringComparison.Ordinal) ? type.Name.Substring(3).ToLowerInvariant() : type.Name;
        }

        /// <summary>Opens the connection unless it is open already.</summary>
        public static void SafeOpen(IDbConnection connection)
        {
            // A broken connection is closed first, so the Open that follows starts from the Closed
            // state.
            if (connection.State == ConnectionState.Broken)
            {
                connection.Close();
            }
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }
        }

        /// <summary>Delimits an identifier with the given format ("[{0}]", "\"{0}\"" …) after the optional modification.</summary>
        public static string GetDelimitedIdentifier(string identifierDelimiterFormat, string identifier, Func<string, string> identifierModificator)
        {
            if (identifierModificator != null)
            {
                identifier = identifierModificator(identifier);
            }
            // A null format means no delimiting. The modificator runs before formatting, so it
            // sees the bare name: format "[{0}]" with an upper-casing modificator turns "name"
            // into "[NAME]".
            return string.Format(identifierDelimiterFormat ?? "{0}", identifier);
        }

        /// <summary>Builds schema.table.column (parts that are empty are left out) with an optional alias.
        /// Without case sensitivity the names stay undelimited.</summary>
        public static string GetTableDotColumn(string identifierDelimiterFormat, string schema, string table, string column, string alias, bool caseSensitive, Func<string, string> identifierModificator)
        {
            // Without case sensitivity the parts use "{0}" and stay bare, but the alias is still
            // delimited with the given format. Example: "dbo", "Orders", "Id", alias "OrderId" and
            // "[{0}]" give "[dbo].[Orders].[Id] AS [OrderId]" when case-sensitive, and
            // "dbo.Orders.Id AS [OrderId]" otherwise.
            string format = caseSensitive ? identifierDelimiterFormat : "{0}";
            var result = new StringBuilder();
            foreach (string part in new[] { schema, table, column })
            {
                if (string.IsNullOrEmpty(part))
                {
                    continue;
                }
                // A dot is written only between parts that were kept, so a null schema gives
                // "Orders.Id" without a leading dot.
                if (result.Length > 0)
                {
                    result.Append('.');
                }
                result.Append(GetDelimitedIdentifier(format, part, identifierModificator));
            }
            if (!string.IsNullOrEmpty(alias))
            {
                result.Append(" AS ").Append(GetDelimitedIdentifier(identifierDelimiterFormat, alias, identifierModificator));
            }
            return result.ToString();
        }
    }

    /// <summary>Oracle specifics of the command set provider.</summary>
    internal static class OracleConnectionDataProvider
    {
        /// <summary>Reads a value the Oracle driver cannot convert (NUMBER beyond decimal, odd date values) as double or else as text.</summary>
        internal static object ReadSpecialValueFromRow(IDataReader reader, int index, string tableName, ILlLogger logger)
        {
            try
            {
                // A value that cannot be read as double raises one of the two caught exceptions
                // and is then read as text after a warning naming the field and table. Other
                // exceptions propagate.
                return reader.GetDouble(index);
            }
            catch (Exception ex) when (ex is InvalidCastException || ex is OverflowException)
            {
                logger.Warn(LogCategory.DataProvider, "Field {0} of table '{1}' read as text: {2}", reader.GetName(index), tableName, ex.Message);
                return reader.GetString(index);
            }
        }
    }
}
