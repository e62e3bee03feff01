/*
 * Turns a string with embedded {{Name=Default|Option=Value}} parameter definitions into a template
 * plus a list of parsed parameters. GetParametersAndBuildTemplate finds each {{...}} block with a
 * non-greedy regex, cuts the text between blocks into constant pieces, and hands each block to
 * ParseParameter. ParseParameter splits the block into name/value pairs, checks that the pairs
 * cover it without gaps, applies the known options and validates the result. The nested template
 * classes are later evaluated against a dictionary of parameter values, joining constants and
 * resolved values in source order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace evrilix.Reporting.DataProviders
{
    internal class ParameterParser
    {
        // WE NEED TO MATCH THE MODEL PARAMETER DEFINITION '{{' PARAMETERNAME ('=' PARAMETERVALUE)? ['|' PARAMETEROPTION ('=' PARAMATEROPTIONVALUE)]* '}}'
        private const string ParameterExpressionRegex = "{{.+?}}"; // The regex itself is non-greedy, finds the first }}
        /// <summary>
        /// Each match is one Name=Value pair that starts right after the opening braces or a pipe,
        /// and ends with a pipe or with the closing braces at the very end. The value may contain a
        /// pipe only when a backslash precedes it, and that backslash stays in the value. A match
        /// consumes its trailing pipe, so {{P=1|Format=Number}} gives P=1| at index 2 and
        /// Format=Number}} at index 6, back to back.
        /// </summary>
        private const string ParameterOptionRegex = @"(?<=^{{|\|)(\w+?)=(([^\|]|(?<=\\)\|)+)(\||}}$)";
        /// <summary>
        /// Accepts values that begin with at least two dot-separated word runs, such as
        /// Orders.CustomerID or A.B.C; only the start of the value is anchored.
        /// </summary>
        private const string ChoicesSourceFieldRegex = "^(\\w+\\.\\w+)((\\.\\w+)?)+";
        
        private readonly Regex _parameterExpressionMatcher = new Regex(ParameterExpressionRegex);
        /// <summary>
        /// IgnoreCase only affects letter matching here; option names are compared
        /// case-insensitively later through ToUpperInvariant.
        /// </summary>
        private readonly Regex _parameterOptionMatcher = new Regex(ParameterOptionRegex, RegexOptions.IgnoreCase);

        /// <summary>
        /// Used to split the Choices option value; an unescaped pipe has already ended the option
        /// value before this split happens.
        /// </summary>
        public char ChoicesSeparatorChar { get; set; } = ',';

        // Parses the string
        public ParameterParserResult GetParametersAndBuildTemplate(string parametrizedTableName, string rawParametrizedString)
        {
            var parameters = new List<DatasourceParameter>();
            // Null or empty input yields an empty constant and no parameters; no regex runs.
            if (string.IsNullOrEmpty(rawParametrizedString))
            {
                return new ParameterParserResult(new ConstantValue(string.Empty), parameters);
            }
            var paramMatches = _parameterExpressionMatcher.Matches(rawParametrizedString);
            // Text without any {{...}} block is returned unchanged as a single constant.
            if (paramMatches.Count == 0)
            {
                return new ParameterParserResult(new ConstantValue(rawParametrizedString),parameters);
            }
            int lastIndex = 0;
            // RawStringTemplate keeps the input so ToString shows the original text.
            var outerTemplate = new CompositeStringTemplate{RawStringTemplate = rawParametrizedString };
            foreach (Match paramMatch in paramMatches)
            {
                // Check if there are characters between the previously handled param and this one)
                if (paramMatch.Index != lastIndex)
                {
                    // Adjacent blocks such as {{A=1}}{{B=2}} add no empty constant between them,
                    // because the index check above fails.
                    outerTemplate.AddComponent(new ConstantValue(rawParametrizedString.Substring(lastIndex, paramMatch.Index - lastIndex)));
                }
                // A malformed block throws here, so no partial result is returned for the whole
                // string.
                var paramInfo = ParseParameter(parametrizedTableName, paramMatch.Value);

                parameters.Add(paramInfo);
                outerTemplate.AddComponent(new SimpleParameterValue(paramInfo));

                // Moves past the closing braces so the next constant starts right after this
                // block.
                lastIndex = paramMatch.Index + paramMatch.Length;
            }
            // Add was not handled trailing constant string part
            if (lastIndex < rawParametrizedString.Length)
            {
                outerTemplate.AddComponent(new ConstantValue(rawParametrizedString.Substring(lastIndex)));
            }
            return new ParameterParserResult(outerTemplate, parameters);
        }

        private DatasourceParameter ParseParameter(string parametrizedTableName, string paramExpression)
        {
            // Matches run against the whole block including its braces, which the regex lookbehind
            // and end anchor rely on.
            var optionMatches = _parameterOptionMatcher.Matches(paramExpression);
            // A block without any Name=Value pair, such as {{P}}, is rejected here.
            if (optionMatches == null || optionMatches.Count == 0)
            {
                throw new LL_BadDatabaseStructure_Exception($"The syntax of the data source parameter definition '{paramExpression}' is invalid. " +
                                                            "A name and a default value are required, e.g. {MyParameter=DefaultValue}.");
            }

            // Runs before any option is applied, so text that no pair covers is reported rather
            // than silently dropped.
            ValidateBasicSyntax(paramExpression, optionMatches);

            //Process result for name and default value
            var param = new DatasourceParameter
            {
                Name = optionMatches[0].Groups[1].Value,
                DefaultValue = optionMatches[0].Groups[2].Value,
                // Format defaults to: Text - only different if set by option
                Format = DatasourceParameterType.Text,
                ParametrizedTableName = parametrizedTableName
            };

            // Options start at the second pair, since the first pair supplies name and default. A
            // repeated option overwrites the earlier one, because each case just assigns.
            for (int i = 1; i < optionMatches.Count; i++)
            {
                var optionMatch = optionMatches[i];
                var optionName = optionMatch.Groups[1].Value;
                var optionValue = optionMatch.Groups[2].Value;
                // ToUpperInvariant makes option names case-insensitive, so format=date and
                // FORMAT=DATE behave the same.
                switch (optionName.ToUpperInvariant())
                {
                    case "MULTISELECT":
                        // bool.TryParse accepts true and false in any letter case; any other text
                        // throws.
                        if (bool.TryParse(optionValue, out bool multiSelect))
                        {
                            param.MultiSelect = multiSelect;
                        }
                        else
                        {
                            throw new LL_BadDatabaseStructure_Exception($"The value '{optionValue}' for the 'MultiSelect' option of the data source parameter '{param.Name}' is invalid. Expected: true/false.");
                        }
                        break;
                    case "CHOICES":
                        {
                            // With the default separator, Choices=a, b,,c yields a, b and c: the
                            // split drops empty pieces, and the trim and filter drop pieces made
                            // only of spaces.
                            var choices = optionValue.Split(new[] { ChoicesSeparatorChar }, StringSplitOptions.RemoveEmptyEntries);
                            param.Choices = choices.Select(c => c.Trim()).Where(c => !string.IsNullOrEmpty(c)).ToList();
                        }
                        break;
                    case "FORMAT":
                        // Any other value, including Text, keeps the Text format set above.
                        switch (optionValue.ToUpperInvariant())
                        {
                            case "NUMBER":
                                param.Format = DatasourceParameterType.Number;
                                break;
                            case "DATE":
                                param.Format = DatasourceParameterType.Date;
                                break;
                            default:
                                // Leave at default type
                                break;
                        }
                        break;
                    case "CHOICESFIELD":
                        if (Regex.IsMatch(optionValue, ChoicesSourceFieldRegex, RegexOptions.ExplicitCapture | RegexOptions.CultureInvariant))
                        {
                            param.ChoicesField = optionValue;
                        }
                        else
                        {
                            throw new LL_BadDatabaseStructure_Exception($"The value '{optionValue}' for the ChoicesField option of the data source parameter '{param.Name}' is invalid. A valid [1:1] identifier was expected.");
                        }
                        break;
                    case "DISPLAYFORMULA":
                        param.DisplayFormula = optionValue;
                        break;
                    case "HIDDEN":
                        if (bool.TryParse(optionValue, out bool hidden))
                        {
                            param.Hidden = hidden;
                        }
                        else
                        {
                            throw new LL_BadDatabaseStructure_Exception($"The value '{optionValue}' for the 'Hidden' option of the data source parameter '{param.Name}' is invalid. Expected: true/false.");
                        }
                        break;
                    case "ALLOWNULL":
                        if (bool.TryParse(optionValue, out bool allowNull))
                        {
                            param.AllowNull = allowNull;
                        }
                        else
                        {
                            throw new LL_BadDatabaseStructure_Exception($"The value '{optionValue}' for the 'AllowNull' option of the data source parameter '{param.Name}' is invalid. Expected: true/false.");
                        }
                        break;
                    default:
                        // Ignore unknown options (maybe used by some other syntax)
                        break;
                }
            }

            // Rules that involve several options can only be checked here, after all options are
            // applied.
            ValidateParsedParameter(param, paramExpression);

            return param;
        }

        /// <summary>
        /// Requires each match to start exactly where the previous one ended, beginning right after
        /// the opening braces, so every character of the block belongs to some pair. For
        /// {{P=1|junk}} the single match P=1| ends at 6 while the block is 12 long, so |junk is
        /// reported.
        /// </summary>
        private static void ValidateBasicSyntax(string paramExpression, MatchCollection parameterOptions)
        {
            int indexPassed = "{{".Length;
            string illegalChars = null;
            int firstIlleageCharIndex = -1;
            for (int i = 0; i < parameterOptions.Count; i++)
            {
                var optionMatch = parameterOptions[i];
                // A gap before a match is text that does not form a pair: in {{P=1|a b|Q=2}} the
                // matches end at 6 and restart at 10, so a b| is reported.
                if (optionMatch.Index != indexPassed)
                {
                    firstIlleageCharIndex = indexPassed;
                    illegalChars = paramExpression.Substring(firstIlleageCharIndex, optionMatch.Index - firstIlleageCharIndex);
                    break;
                }
                indexPassed = optionMatch.Index + optionMatch.Length;
            }
            // No gap was found, but the last match ended with a pipe rather than the closing
            // braces, so unmatched text remains before them.
            if (firstIlleageCharIndex == -1 && indexPassed != paramExpression.Length)
            {
                // -1 is for trailing '|'
                firstIlleageCharIndex = indexPassed - 1;
                // The length minus two keeps the closing braces out of the reported text.
                illegalChars = paramExpression.Substring(firstIlleageCharIndex, paramExpression.Length - firstIlleageCharIndex - "}}".Length);
            }
            if (firstIlleageCharIndex != -1)
            {
                throw new LL_BadDatabaseStructure_Exception(String.Format("The data source parameter contains the unexpected option '{0}' at position {1} of '{2}'.", illegalChars, indexPassed, paramExpression));
            }
        }

        /// <summary>
        /// Checks run in a fixed order and the first failure throws, so a parameter that breaks
        /// several rules reports only the earliest one; the Choices with ChoicesField conflict is
        /// checked last.
        /// </summary>
        private void ValidateParsedParameter(DatasourceParameter param, string paramExpression)
        {
            if (string.IsNullOrEmpty(param.Name))
            {
                throw new LL_BadDatabaseStructure_Exception($"A name for the data source parameter is missing in '{paramExpression}'.");
            }
            if (string.IsNullOrEmpty(param.DefaultValue))
            {
                throw new LL_BadDatabaseStructure_Exception($"A default value for the data source parameter is missing in '{paramExpression}'.");
            }
            // MultiSelect needs a source of values, either a non-empty Choices list or a
            // ChoicesField.
            if (param.MultiSelect)
            {
                if (param.Choices == null || param.Choices.Count == 0)
                {
                    if (string.IsNullOrEmpty(param.ChoicesField))
                    {
                        throw new LL_BadDatabaseStructure_Exception($"The MultiSelect=True option of the data source parameter '{param.Name}' is invalid because no values have been specified for the 'Choices' option.");
                    }
                }
            }
            if (!string.IsNullOrEmpty(param.DisplayFormula))
            {
                if (param.Choices == null || param.Choices.Count == 0)
                {
                    if (string.IsNullOrEmpty(param.ChoicesField))
                    {
                        throw new LL_BadDatabaseStructure_Exception($"The DisplayFormula option of the data source parameter '{param.Name}' is invalid because no values have been specified for the 'Choices' option.");
                    }
                }
            }
            // Comparison is exact and case-sensitive, so with Choices=a,b a default of A throws.
            // An empty list, as from Choices=, also fails here.
            if (param.Choices != null && !param.Choices.Contains(param.DefaultValue))
            {
                throw new LL_BadDatabaseStructure_Exception($"The data source parameter '{param.Name}' has a default value which is not part of its choices list.");
            }

            if (param.Format == DatasourceParameterType.Number)
            {
                Action<string> parseException = (memberName) =>
                    { throw new LL_BadDatabaseStructure_Exception($"{memberName} of the data source parameter '{param.Name}' is not numeric, but the format of that parameter is set to 'Number'."); };
                // Invariant culture means 1.5 passes and 1,5 fails on any machine; the Float style
                // allows a sign, an exponent and surrounding whitespace.
                if (!double.TryParse(param.DefaultValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out double _))
                {
                    parseException($"The default value '{param.DefaultValue}'");
                }
                if (param.Choices != null)
                {
                    foreach (var choice in param.Choices)
                    {
                        if (!double.TryParse(choice, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out double _))
                        {
                            parseException($"The value '{choice}' in the choices");
                        }
                    }
                }
            }
            if (param.Format == DatasourceParameterType.Date)
            {
                Action<string> parseException = (memberName) =>
                { throw new LL_BadDatabaseStructure_Exception($"{memberName} of the data source parameter '{param.Name}' is not a date, but the format of that parameter is set to 'Date'."); };
                // Unlike the number check, dates are parsed with the current culture, so the
                // accepted formats depend on the machine's settings.
                if (!DateTime.TryParse(param.DefaultValue, out DateTime _))
                {
                    parseException($"The default value '{param.DefaultValue}'");
                }
                if (param.Choices != null)
                {
                    foreach (var choice in param.Choices)
                    {
                        if (!DateTime.TryParse(choice, out DateTime _))
                        {
                            parseException($"The value '{choice}' in the choices");
                        }
                    }
                }
            }

            if (param.Choices != null && !string.IsNullOrEmpty(param.ChoicesField))
            {
                throw new LL_BadDatabaseStructure_Exception($"The data source parameter '{param.Name}' is invalid because the options 'Choices' and 'ChoicesField' must not be used at the same time.");
            }
        }

        /// <summary>
        /// Joins its parts in insertion order; each part resolves itself against the same value
        /// dictionary.
        /// </summary>
        private class CompositeStringTemplate : IStringTemplate
        {
            private readonly List<IStringTemplate> _components = new List<IStringTemplate>();
            public void AddComponent(IStringTemplate component)
            {
                _components.Add(component);
            }
            public string Evaluate(IDictionary<string, object> paramValues)
            {
                var resultString = new StringBuilder();
                for (int i = 0; i < _components.Count; i++)
                {
                    resultString.Append(_components[i].Evaluate(paramValues));
                }
                return resultString.ToString();
            }

            public string RawStringTemplate { get; set; }

            public override string ToString()
            {
                // Falls back to the type name when no raw text was set.
                return RawStringTemplate ?? base.ToString();
            }
        }

        /// <summary>
        /// Literal text between parameter blocks; the value dictionary is ignored.
        /// </summary>
        private class ConstantValue : IStringTemplate
        {
            public ConstantValue(string value)
            {
                Value = value;
            }

            public string Value { get; }

            public string Evaluate(IDictionary<string, object> paramValues)
            {
                return Value;
            }
        }

        /// <summary>
        /// Copies the name and default at construction, so later changes to the DatasourceParameter
        /// do not reach it.
        /// </summary>
        private class SimpleParameterValue : IStringTemplate
        {
            public SimpleParameterValue(DatasourceParameter parameter)
            {
                ParameterName = parameter.Name;
                DefaultValue = parameter.DefaultValue;
            }

            public string ParameterName { get; }
            public string DefaultValue { get; set; }
            public bool IsOptional { get; set; }
            
            public string Evaluate(IDictionary<string, object> paramValues)
            {
                // A supplied value wins only if it is DBNull or has non-empty text; null or empty
                // values fall through to the default. DBNull becomes (NULL), and a DateTime uses
                // the sortable s pattern, yyyy-MM-ddTHH:mm:ss.
                if (paramValues != null && paramValues.TryGetValue(ParameterName, out object paramValue))
                {
                    if (paramValue == DBNull.Value || !string.IsNullOrEmpty(paramValue?.ToString()))
                    return paramValue == DBNull.Value ? "(NULL)" :
                            paramValue is DateTime ? ((DateTime)paramValue).ToString("s") : (paramValue ?? string.Empty).ToString();
                }
                if(DefaultValue != null)// We return the default also for resolvable default path expressions (expressions that can be resolved in the data row) because they should have been replaced previously from an external caller
                {
                    return DefaultValue;
                }
                // Reached only when the default is null: optional parameters then yield empty
                // text, and all others throw.
                if (IsOptional)
                {
                    return string.Empty;
                }
                throw new ListLabelException($"Could not resolve non-optional parameter '{ParameterName}'.");
            }
        }
    }

    /// <summary>
    /// Pairs the built template with the parameters found, listed in the order of their blocks.
    /// </summary>
    internal class ParameterParserResult
    {
        public ParameterParserResult(IStringTemplate stringTemplate, List<DatasourceParameter> parameters)
        {
            StringTemplate = stringTemplate;
            Parameters = parameters;
        }

        public IStringTemplate StringTemplate { get; }

        public List<DatasourceParameter> Parameters { get; }
    }
}
