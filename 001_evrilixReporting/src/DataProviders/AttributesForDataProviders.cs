using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;

namespace evrilix.Reporting.DataProviders
{
    #region Attributes for custom data providers

    /// <summary>
    /// Defines the field type that is used for the marked property.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = false)]
    public sealed class FieldType : Attribute
    {
        /// <summary>Initializes the attribute instance with the given field type.</summary>
        public FieldType(LlFieldType fieldType)
        {
            this.LlFieldType = fieldType;
        }

        /// <summary>Gets the requested field type.</summary>
        public LlFieldType LlFieldType { get; private set; }
    }

    /// <summary>
    /// If a class that inherits <see cref="IDataProvider"/> does not specify a value for <see cref="SchemaRowUsageModeAttribute"/>,
    /// it is handled like an attribute with SchemaRowUsageMode = <see cref="SchemaRowUsageMode.AutomaticallyDefineSchemaOfAddedRowsIfNecessary"/>.
    /// This controls the data provider API's handling of the rows that are explicitly added to a data provider's tables
    /// for situations where rows would be needed implicitly although no rows exist (e. g. if <see cref="IDataProvider.FetchNextRow"/> returns false, but you add a row later anyway).
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public sealed class SchemaRowUsageModeAttribute : Attribute
    {
        /// <summary>Gets or sets the requested mode.</summary>
        public SchemaRowUsageMode SchemaRowUsageMode { get; set; }

        /// <summary>Initializes the attribute instance with the given data.</summary>
        public SchemaRowUsageModeAttribute(SchemaRowUsageMode schemaRowUsageMode)
        {
            SchemaRowUsageMode = schemaRowUsageMode;
        }
    }

    /// <summary>
    /// If a class that inherits <see cref="IDataProvider"/> does not specify a value for <see cref="DataProviderThreadSafenessAttribute"/>,
    /// it is handled like an attribute with DataProviderThreadSafeness = <see cref="DataProviderThreadSafeness.UnknownDefaultMayNotBeSerialized"/>.
    /// <para>
    /// Enforces that LL results in thread-blocking calls if that data provider object is accessed by multiple threads at the same time (at most one at a time).
    /// This does not imply thread-safety of the data provider object's other API members.
    /// </para>
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public sealed class DataProviderThreadSafenessAttribute : Attribute
    {
        /// <summary>Gets or sets the requested mode.</summary>
        public DataProviderThreadSafeness DataProviderThreadSafeness { get; set; }
    }

    /// <summary>
    /// Although it breaks lazy evaluation for certain data providers, it may be useful to allow a data provider to decide
    /// whether lazy evaluation for a certain property will be used, depending on the context it is used for.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public sealed class TableSetUsedIdentifierDelayedModeAttribute : Attribute
    {
        /// <summary>Initializes the attribute instance.</summary>
        public TableSetUsedIdentifierDelayedModeAttribute()
        {
        }
    }

    #endregion Attributes for custom data providers

    #region 12.2 - ExecuteNativeAggregateFunction

    /// <summary>
    /// <see cref="ExecuteNativeAggregateFunctionArguments"/> encapsulates the arguments passed to
    /// <see cref="IDataProvider.ExecuteNativeAggregateFunction"/>.
    /// </summary>
    [DebuggerDisplay("{Function}({Parameter1}, {Parameter2})  -->  {Filter}")]
    public class ExecuteNativeAggregateFunctionArguments
    {
        /// <summary>Gets the native aggregate function that shall be executed.</summary>
        public NativeAggregateFunction Function { get; private set; }

        /// <summary>Gets the name of the database table to apply this request to.</summary>
        public string TableName { get; private set; }

        /// <summary>Gets the field expression; used as parameter 1 for "TopN" function.</summary>
        public string Expression { get; private set; }

        /// <summary>
        /// Get a list of all identifiers that were used when evrilix.ListLabel requested a database statement from the data provider, including the identifiers in the specified filter expression.
        /// This list may be a subset of all identifiers of the database (if lazy evaluation is used) or even be empty (if the data source supports handling of empty SELECT statement lists),
        /// or it might also contain more columns than currently necessary, so the caller cannot rely on the existence of any column in this list (must be handled by system dependant exception handling).
        /// If data providers implement the methods ClearUsedIdentifiers and AddUsedIdentifier correctly, evrilix.ListLabel will submit an up-to-date list.
        /// These collected lists are available using the TableSet.UsedIdentifiers for later session initializations.
        /// </summary>
        public ReadOnlyCollection<string> UsedIdentifiers { get; private set; }

        /// <summary>
        /// Gets data provider specific filter expression, that defines which rows of the selected table should be included.
        /// The format of this string is data provider specific.
        /// Some data providers may be able to parse ANSI-92 SQL syntax, while others may use anything else as it fits their purpose.
        /// For example, the SharePoint data provider uses a simplified OData syntax.
        /// </summary>
        public string Filter { get; private set; }

        /// <summary>Gets the filter parameters if the data source supports parameterized queries; otherwise, this property is null.</summary>
        public object[] FilterParameters { get; private set; }

        /// <summary>
        /// Gets a value indicating whether only rows with different values for the current identifer should be selected.
        /// This parameter is relevant for uses of the function <see cref="NativeAggregateFunction.Sum"/> and <see cref="NativeAggregateFunction.Average"/> only.
        /// If the underlying data is denormalized this should only be considered if the identifier is a case-insensitive string
        /// (normally this is true for IDs that were introduced for normalization, but not for identifiers that are defined by
        /// the database specific denormalized data, so reverting to normalization is not possible).
        /// </summary>
        public bool Distinct { get; private set; }

        /// <summary>Gets the first parameter of the function, depending on the used NativeAggregateFunction.</summary>
        public string Parameter1 { get; private set; }

        /// <summary>Gets the second parameter of the function, depending on the used NativeAggregateFunction.</summary>
        public string Parameter2 { get; private set; }

        /// <summary>
        /// Gets the identifier for the current row of the primary table of the query (the first column of the selected columns).
        /// It is necessary to specify that whe calculating the functions <see cref="NativeAggregateFunction.DatabaseAggregateFunction"/>,
        /// <see cref="NativeAggregateFunction.Sum"/>, <see cref="NativeAggregateFunction.Count"/> and <see cref="NativeAggregateFunction.Average"/>
        /// if there are several rows of the <see cref="TableName"/> that belong to the current row.
        /// This should usually not be necessary in an ID-normalized database structure.
        /// </summary>
        public string CurrentId { get; private set; }

        /// <summary>
        /// Initializes the object with the specified data.
        /// </summary>
        public ExecuteNativeAggregateFunctionArguments(
            NativeAggregateFunction function,
            string tableName,
            string expression,
            ReadOnlyCollection<string> usedIdentifiers,
            bool distinct,
            string filter,
            object[] filterParameters,
            string parameter1,
            string parameter2,
            string currentId)
        {
            Function = function;
            TableName = tableName;
            Expression = expression;
            Distinct = distinct;
            Filter = filter;
            FilterParameters = filterParameters;
            Parameter1 = parameter1;
            Parameter2 = parameter2;
            CurrentId = currentId;
            UsedIdentifiers = usedIdentifiers;
        }

        internal int ComputeFunctionCallHash()
        {
            unchecked
            {
                int hash = (int)2166136261;

                hash = (hash * 16777619) ^ Function.GetHashCode();
                hash = (hash * 16777619) ^ TableName.GetHashCode();
                hash = (hash * 16777619) ^ Expression.GetHashCode();
                hash = (hash * 16777619) ^ (Filter ?? "[null]").GetHashCode();
                hash = (hash * 16777619) ^ Distinct.GetHashCode();
                hash = (hash * 16777619) ^ CurrentId.GetHashCode();
                hash = (hash * 16777619) ^ (Parameter1 ?? "[null]").GetHashCode();
                hash = (hash * 16777619) ^ (Parameter2 ?? "[null]").GetHashCode();
                if (FilterParameters == null)
                    hash = (hash * 16777619) ^ "[null]".GetHashCode();
                else
                {
                    foreach (object par in FilterParameters)
                        hash = (hash * 16777619) ^ (par ?? "[null]").GetHashCode();
                }

                return hash;
            }
        }
    }

    /// <summary>
    /// Contains arguments passed to <see cref="IDataProvider.CheckNativeAggregateFunctionSyntax"/>
    /// </summary>
    public sealed class CheckNativeAggregateFunctionSyntaxArguments : ExecuteNativeAggregateFunctionArguments
    {
        /// <summary>Gets or sets the error text that explains what's wrong with the given aggregate function syntax.</summary>
        public string ErrorText { get; set; }

        /// <summary>Gets or sets the error identifier that explains what's wrong with the given aggregate function syntax.</summary>
        internal uint ErrorId { get; set; }

        /// <summary>
        /// Initializes the object with the specified data.
        /// </summary>
        public CheckNativeAggregateFunctionSyntaxArguments(
            NativeAggregateFunction function,
            string tableName,
            string expression,
            ReadOnlyCollection<string> usedIdentifiers,
            bool distinct,
            string filter,
            object[] filterParameters,
            string parameter1,
            string parameter2,
            string errorText)
            : base(function, tableName, expression, usedIdentifiers, distinct, filter, filterParameters, parameter1, parameter2, String.Empty)
        {
            ErrorText = errorText;
        }
    }

    #endregion 12.2 - ExecuteNativeAggregateFunction
}
