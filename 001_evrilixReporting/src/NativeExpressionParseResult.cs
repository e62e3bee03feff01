using evrilix.Reporting;
using evrilix.Reporting.Services;
using System;
using System.Diagnostics;

namespace evrilix.Reporting
{
    /// <summary>
    /// Result of a call to <see cref="LlCore.LlExprParse"/>.
    /// </summary>
    /// <remarks>
    /// <para>This instance should always be used via a using statement to ensure that LlCore.LlExprFree is called on disposal.</para>
    /// </remarks>
    [DebuggerDisplay("{_expression}  -->  {_translatedFilter}")]
    sealed class NativeExpressionParseResult : IDisposable
    {
        readonly string _expression;
        readonly IntPtr _parsedExpression;
        readonly LlCore _core;
        string[] _usedTables;
        string _translatedFilter;
        object[] _translatedFilterParameters;
        bool _hasUncacheableFilter;

        /// <summary>
        /// A "Null" expression result.
        /// </summary>
        /// <remarks>
        /// <para>This static instance can be used to prevent repeated calls into the native core with the parameter null, which will always return the same value.</para>
        /// </remarks>
        public static readonly NativeExpressionParseResult NullExpressionResult = new NativeExpressionParseResult(null, null);

        /// <summary>
        /// Parses the expression string.
        /// </summary>
        /// <param name="expression"></param>
        /// <param name="llCore"></param>
        public NativeExpressionParseResult(string expression, LlCore llCore)
        {
            if (string.IsNullOrEmpty(expression))
                return;

            _expression = expression;
            _core = llCore;
            _parsedExpression = _core.LlExprParse(expression, true);
        }

        /// <summary>
        /// Determines which tables are used in the expression.
        /// </summary>
        private string[] ExtractUsedTables()
        {
            if (ParsedExpression == IntPtr.Zero)
                return Array.Empty<string>();

            var fullyQualifiedVarNames = _core.LlExprGetUsedVarsExt(ParsedExpression, true);
            string[] usedTablesList = new string[fullyQualifiedVarNames.Count];
            for (int i = 0; i < fullyQualifiedVarNames.Count; i++)
            {
                int dotPos = fullyQualifiedVarNames[i].LastIndexOf(".");
                if (dotPos != -1)
                {
                    usedTablesList[i] = fullyQualifiedVarNames[i].Substring(0, dotPos);
                    if (usedTablesList[i].Contains("@"))
                    {
                        throw new LL_Expression_Exception(_core.LoadString(3845));
                    }
                }
            }


            return usedTablesList;
        }

        /// <summary>
        /// Return a filter translated for using on the data or null if no translation was possible.
        /// </summary>
        /// <param name="filterParameters"></param>
        /// <param name="baseTableName"></param>
        public string GetTranslatedFilter(out object[] filterParameters, string baseTableName)
        {
            filterParameters = null;
            if (ParsedExpression == IntPtr.Zero)
                return null;

            if (_translatedFilter != null)
            {
                // If we had translated the filter before, then we will reuse the translation...
                // calling into the native core is overly expensive in that matter...
                filterParameters = _translatedFilterParameters;
                return _translatedFilter;
            }

            object hostExpr = new object();
            object parameters = new object();
            int error = _core.LlExprTranslateToHostExpression(_parsedExpression, ref hostExpr, ref parameters,
                                                              baseTableName);
            if (error != 0)
            {
                return null; // default to fetching all data with no filter
            }

            // cache this filter.
            if (!_hasUncacheableFilter)
            {
                if (UsedTables != null)
                {
                    bool samePrefix = true;
                    for (int i = 0; i < UsedTables.Length; i++)
                        if (UsedTables[i] != baseTableName)
                            samePrefix = false;

                    if (samePrefix)
                    {
                        _translatedFilter = (string) hostExpr;
                        _translatedFilterParameters = parameters as object[];
                    }
                    else _hasUncacheableFilter = true;
                }
            }
            filterParameters = parameters as object[];
            return (string) hostExpr;
        }

        public IntPtr ParsedExpression
        {
            get { return _parsedExpression; }
        }

        public string[] UsedTables
        {
            get
            {
                if (_usedTables == null)
                    _usedTables = ExtractUsedTables();
                return _usedTables;
            }
        }

        public string BaseTableName
        {
            get
            {
                if (UsedTables.Length == 0)
                    throw new LL_Expression_Exception(_core.LoadString(3848));

                if (UsedTables.Length > 1) // should use an aggregate function ... #2881 and visual results are bad..
                    VerifyAllIdentifiersFromOneTable(UsedTables);

                return UsedTables[0]; // We are always expecting a fully grounded name, otherwise we would have already failed on sanity checks for the aggregate function parameter
            }
        }

        private void VerifyAllIdentifiersFromOneTable(string[] usedTables)
        {
            if (usedTables.Length == 0)
                throw new ArgumentException("VerifyAllIdentifiersFromOneTable requries at least one table name");
            string commonBaseTable = usedTables[0];
            for (int i = 1; i < usedTables.Length; i++)
            {
                if (usedTables[i] != commonBaseTable)
                {
                    throw new LL_Expression_Exception(_core.LoadString(3849));
                }
            }
        }

        #region IDisposable Support
		private bool disposedValue; // To detect redundant calls

        void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (_parsedExpression != IntPtr.Zero)
                    _core.LlExprFree(_parsedExpression);

                disposedValue = true;
            }
        }

        ~NativeExpressionParseResult()
        {
            Dispose(false);
        }
        #endregion

        #region IDisposable Support

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
