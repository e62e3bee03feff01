/*
 * Binds values to data source parameters. UpdateParameterValues takes a dictionary that maps names
 * to values. Three events carry either the whole parameter set or a single parameter.
 * GetParameters and GetUsedIdentifiers expose the parameters and the identifiers of a given type.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// Hidden from property grids and IntelliSense, though it stays public.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IParameterBinder
    {
        event EventHandler<UpdateDatasourceParametersEventArgs> BeforeUpdateParameterValues;
        event EventHandler<UpdateDatasourceParametersEventArgs> AfterUpdateParameterValues;
        event EventHandler<UpdateDatasourceParameterEventArgs> BeforeUpdateDatasourceParameter;
        void UpdateParameterValues(Dictionary<string, object> paramValues);
        ReadOnlyCollection<DatasourceParameter> GetParameters();
        bool HasBindings { get; }
        ReadOnlyCollection<string> GetUsedIdentifiers(LlIdentifierType identifierType);
    }
}
