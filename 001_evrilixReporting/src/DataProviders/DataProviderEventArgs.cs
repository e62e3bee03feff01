using System;
using System.Collections.Generic;
using System.Reflection;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>Event arguments before a bound datasource property gets a new parameter value.</summary>
    public class UpdateDatasourceParameterEventArgs : EventArgs
    {
        public UpdateDatasourceParameterEventArgs(PropertyInfo property, object targetObject, object value)
        {
            Property = property;
            TargetObject = targetObject;
            Value = value;
        }

        public PropertyInfo Property { get; }
        public object TargetObject { get; }
        public object Value { get; set; }
    }

    /// <summary>Event arguments before/after all parameter values of a binder are updated.</summary>
    public class UpdateDatasourceParametersEventArgs : EventArgs
    {
        public UpdateDatasourceParametersEventArgs(Dictionary<string, object> parameterValues)
        {
            ParameterValues = parameterValues;
        }

        public Dictionary<string, object> ParameterValues { get; }
    }

    /// <summary>Event arguments when a DbConnectionDataProvider has read its tables and relations.</summary>
    public class DbConnectionDataProviderInitializedEventArgs : EventArgs
    {
        public DbConnectionDataProviderInitializedEventArgs(DbCommandSetDataProvider provider)
        {
            Provider = provider;
        }

        public DbCommandSetDataProvider Provider { get; }
    }

    public delegate void DbConnectionDataProviderInitializedHandler(object sender, DbConnectionDataProviderInitializedEventArgs e);
}
