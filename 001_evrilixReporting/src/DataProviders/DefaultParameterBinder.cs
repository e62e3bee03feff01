using evrilix.Reporting.DataProviders.Properties;
using evrilix.Reporting.Tokenizer;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Reflection;

namespace evrilix.Reporting.DataProviders
{
	/// <summary>
	/// The default implementation for binding datasource parameters to datasource properties.
	/// </summary>
	/// <remarks>Subsequent versions of list &amp; label may employ a different implementation. Binding directly against this class
	/// is not recommended, instead use <see cref="IParameterBinder"/> or your data provider's specific interface to access
	/// parameter-related functionality.</remarks>
	internal class DefaultParameterBinder : IParameterBinder
	{
		[DebuggerDisplay("[{PropertyCaption}] <---- {ValueTemplate}")]
		private class ParameterBoundProperty : ParameterBinding
		{
			public ParameterBoundProperty(string propertyCaption, IStringTemplate valueTemplate, Action<string> setter, StringGetter getter, string initialValue)
			{
				PropertyCaption = propertyCaption ?? throw new ArgumentNullException("propertyCaption");
				ValueTemplate = valueTemplate ?? throw new ArgumentNullException("valueTemplate");
				Setter = setter ?? throw new ArgumentNullException("setter");
				Getter = getter ?? throw new ArgumentNullException("getter");
				InitialValue = initialValue;
			}

			public string PropertyCaption { get; }

			public string InitialValue { get; protected set; }
		}

		private ParameterParser parser;
		private IDataProvider _dataProvider;
		private List<string> _usedTables = new List<string>();
		private List<string> _usedIdentifiers = new List<string>();

		private abstract class ParameterBinding
		{
			/// <summary>
			/// Gets the formula to evaluate when updating the value.
			/// </summary>
			public IStringTemplate ValueTemplate { get; protected set; }

			/// <summary>
			/// Gets the setter delegate. Note that the input strings are not properly type-converted.
			/// </summary>
			public Action<string> Setter { get; protected set; } 

			/// <summary>
			/// Gets the getter delegate. Note that the return strings are not properly type-converted.
			/// </summary>
			public StringGetter Getter { get; protected set; }
		}

		private delegate string StringGetter();

		private Dictionary<string, List<ParameterBinding>> _parameterToDependentProperties;
		private List<DatasourceParameter> _managedParameters;
		private Dictionary<string, object> _previousParameterContents;
		private bool _valuesHaveChanged;

		// Events
		public event EventHandler<UpdateDatasourceParametersEventArgs> BeforeUpdateParameterValues;
		public event EventHandler<UpdateDatasourceParametersEventArgs> AfterUpdateParameterValues;
		public event EventHandler<UpdateDatasourceParameterEventArgs> BeforeUpdateDatasourceParameter;


		/// <summary>
		/// Provides data provider parameter binding support using default implementation.
		/// </summary>
		/// <param name="dataProvider">The provider for which this parameter binder will be instantiated.</param>
		public DefaultParameterBinder(IDataProvider dataProvider)
		{
			ValuesHaveChanged = false;
			_dataProvider = dataProvider ?? throw new ArgumentNullException("dataProvider");
		}


		/// <summary>
		/// Binds the given property to the parameters contained in its value.
		/// </summary>
		/// <param name="parametrizedTableName">The name of the table the parameters belong to.</param>
		/// <param name="targetObject">The target object to create the property binding for.</param>
		/// <param name="propertyName">The target property's name to create the binding for.</param>
		/// <param name="initialValue">An optional value to use instead of the property's current value.</param>
		public void BindProperty(string parametrizedTableName, object targetObject, string propertyName, string initialValue = null)
		{
			if (targetObject == null)
			{
				throw new ArgumentNullException("targetObject");
			}
			if (propertyName == null)
			{
				throw new ArgumentNullException("propertyName");
			}

			PropertyInfo property = targetObject.GetType().GetProperty(propertyName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
			if (property == null)
			{
				throw new ArgumentException("No property with the name '" + propertyName + "' was found on type '" + targetObject.GetType().Name + "'.");
			}

			// Construct the setter method including object type conversion
			Action<string> setter = (newValue) =>
			{
				object value = newValue == "(NULL)" ? DBNull.Value : (object)newValue;

				UpdateDatasourceParameterEventArgs args = new UpdateDatasourceParameterEventArgs(property, targetObject, value);
				BeforeUpdateDatasourceParameter?.Invoke(this, args);

#pragma warning disable S3011 // MethodInfo.SetValue and PropertyInfo.SetValue bypass access restrictions
				property.GetSetMethod(true).Invoke(targetObject, new object[] { args.Value });
#pragma warning restore S3011 // MethodInfo.SetValue and PropertyInfo.SetValue bypass access restrictions
			};

			// Construct the getter method
			StringGetter getterString = new StringGetter(() =>
			{
#pragma warning disable S3011 // MethodInfo.SetValue and PropertyInfo.SetValue bypass access restrictions
				object propertyValue = property.GetGetMethod(true).Invoke(targetObject, Array.Empty<object>());
#pragma warning restore S3011 // MethodInfo.SetValue and PropertyInfo.SetValue bypass access restrictions
				return propertyValue == DBNull.Value ? string.Empty : propertyValue?.ToString();
			});

			// Parse the value
			ParameterParserResult parseResult = null;
			string resultStr = null;
			try
			{
				string existingValue = initialValue ?? getterString();
				if (parser == null)
					parser = new ParameterParser();
				parseResult = parser.GetParametersAndBuildTemplate(parametrizedTableName, existingValue);
				if (parseResult.Parameters.Count == 0)
				{
					// no parameters in this property - update it just for 
					// initial values
					if (initialValue != null)
						setter(initialValue);

					return;
				}

				// compute the initial value without any contents
				resultStr = parseResult.StringTemplate.Evaluate(null);
				setter(resultStr);
			}
			catch (InvalidCastException)
			{
				// invalid property type for binding - just do nothing
				return;
			}

			// Create the afterParameterChanged delegate for this property
			ParameterBoundProperty propertyBinding = new ParameterBoundProperty(targetObject.GetType().Name + "." + property.Name, parseResult.StringTemplate, setter, getterString, resultStr);

			// Set up the dependency map
			if (_parameterToDependentProperties == null)
				_parameterToDependentProperties = new Dictionary<string, List<ParameterBinding>>();
			foreach (DatasourceParameter parameter in parseResult.Parameters)
			{
				if (_managedParameters == null)
					_managedParameters = new List<DatasourceParameter>();
				_managedParameters.Add(parameter);

				// create used object list
				if (!string.IsNullOrEmpty(parameter.ChoicesField))
				{
					ITable table = _dataProvider.Tables?.Where(t => parameter.ChoicesField.StartsWith(t.TableName))
						.OrderByDescending(t => t.TableName.Length).FirstOrDefault();
					if (table != null)
					{
						string tableName = table.TableName;
						if (!_usedTables.Contains(tableName))
							_usedTables.Add(tableName);
					}
					string fieldName = parameter.ChoicesField;
					if (!_usedIdentifiers.Contains(fieldName))
						_usedIdentifiers.Add(fieldName);
				}

				List<ParameterBinding> propertyList;
				if (!_parameterToDependentProperties.TryGetValue(parameter.Name, out propertyList))
				{
					propertyList = new List<ParameterBinding>(1);
					_parameterToDependentProperties.Add(parameter.Name, propertyList);
				}
				propertyList.Add(propertyBinding);
			}
		}

		public void ResetToInitialValues()
		{
			if (_parameterToDependentProperties != null)
			{
				foreach (string parameterName in _parameterToDependentProperties.Keys)
				{
					foreach (ParameterBoundProperty boundProperty in _parameterToDependentProperties[parameterName])
					{
						if (boundProperty.InitialValue != null)
						{
							boundProperty.Setter(boundProperty.InitialValue);
						}
					}
				}
			}
		}

		/// <summary>
		/// Notifies the <see cref="IParameterBinder"/> object that the input parameters
		/// have been updated. The parameter binder will evaluate and update any datasource properties
		/// with the new values.
		/// </summary>
		/// <param name="parameterContents">The mapping of datasource parameter name to parameter value.</param>
		public void UpdateParameterValues(Dictionary<string, object> parameterContents)
		{
			BeforeUpdateParameterValues?.Invoke(this, new UpdateDatasourceParametersEventArgs(parameterContents));
			ValuesHaveChanged = false;

			Dictionary<string, object> changedParameterContents;
			if (_previousParameterContents == null)
            {
				changedParameterContents = parameterContents;
				ValuesHaveChanged = true;
			}
			else
			{
				changedParameterContents = new Dictionary<string, object>();
				foreach (KeyValuePair<string, object> entry in parameterContents)
				{
					object oldValue;
					if (!_previousParameterContents.TryGetValue(entry.Key, out oldValue) || !object.Equals(oldValue, entry.Value))
					{
						ValuesHaveChanged = true;
						changedParameterContents.Add(entry.Key, entry.Value);
					}
				}
			}

			List<ParameterBinding> updatedProperties = new List<ParameterBinding>(changedParameterContents.Count);
			foreach (KeyValuePair<string, object> entry in changedParameterContents)
			{
				List<ParameterBinding> propertyList;
				if (_parameterToDependentProperties.TryGetValue(entry.Key, out propertyList))
				{
					foreach (ParameterBinding propertyBinding in propertyList)
					{
						// update each property bound onto this parameter exactly once
						if (!updatedProperties.Contains(propertyBinding))
						{
							string value = propertyBinding.ValueTemplate.Evaluate(parameterContents);
							propertyBinding.Setter(value);
							updatedProperties.Add(propertyBinding);
						}
					}
				}
			}

			_previousParameterContents = parameterContents;
			AfterUpdateParameterValues?.Invoke(this, new UpdateDatasourceParametersEventArgs(parameterContents));
		}

		/// <summary>
		/// Gets or sets whether any parameter has changed since this value was
		/// last queried. After querying, this value is reset.
		/// </summary>
		public bool ValuesHaveChanged
		{
			get
			{
				bool result = _valuesHaveChanged;
				_valuesHaveChanged = false;
				return result;
			}
			private set
			{
				_valuesHaveChanged = value;
			}
		}

		/// <summary>
		/// Gets all parameters that are supported and bound by this binder.
		/// </summary>
		/// <returns>All parameters supported and required by this binder.</returns>
		public ReadOnlyCollection<DatasourceParameter> GetParameters()
		{
			return new ReadOnlyCollection<DatasourceParameter>(_managedParameters ?? new List<DatasourceParameter>());
		}

		public ReadOnlyCollection<string> GetUsedIdentifiers(LlIdentifierType identifierType)
        {
			if (identifierType.HasFlag(LlIdentifierType.Tables))
				return _usedTables.AsReadOnly();
			else if (identifierType.HasFlag(LlIdentifierType.Fields))
				return _usedIdentifiers.AsReadOnly();

			return null;
		}

		/// <summary>
		/// Gets a value indicating whether any datasource properties were bound to parameters using this instance.
		/// </summary>
		public bool HasBindings
		{
			get
			{
				return _managedParameters != null && _managedParameters.Count > 0;
			}
		}

	}
}
