using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace evrilix.Reporting.DataProviders;

[EditorBrowsable(EditorBrowsableState.Never)]
[Browsable(false)]
public class DatasourceParameter
{
  internal bool DefaultValueIsFormula { get; set; }

  /// <summary>
  /// The name of the parameter
  /// </summary>
  public string Name { get; internal set; }
  /// <summary>
  /// The default value to be used for the data definition of the parameter table.
  /// </summary>
  public string DefaultValue { get; internal set; }
  /// <summary>
  /// Defines whether multiselection is enabled or not.
  /// </summary>
  public bool MultiSelect { get; internal set; }
  /// <summary>
  /// Defines if Null is allowed as a possible options or not.
  /// </summary>
  public bool AllowNull { get; internal set; }
  /// <summary>
  ///  Defines the type of the parameter.
  /// </summary>
  public DatasourceParameterType Format { get; internal set; }
  /// <summary>
  /// Static list of possible options to be shown in the dialog.
  /// </summary>
  public List<string> Choices { get; internal set; }
  /// <summary>
  /// The label name in the resulting collection, if this is set to another table.
  /// </summary>
  public string ChoicesField { get; internal set; }
  /// <summary>
  /// Define how choices get displayed
  /// </summary>
  public string DisplayFormula { get; internal set; }
  /// <summary>
  /// The name of the parametrized table.
  /// </summary>
  public string ParametrizedTableName { get; internal set; }
  /// <summary>
  /// If this parameter should be hidden in designer dialog.
  /// </summary>
  public bool Hidden { get; internal set; }

  public override bool Equals(object obj)
  {
    if (obj == null)
      return false;

    if (obj is DatasourceParameter other)
    {
      if (other.Choices is null || Choices != null && other.Choices.SequenceEqual(Choices))
      {
        return other.ChoicesField == ChoicesField &&
          other.DisplayFormula == DisplayFormula &&
          other.DefaultValue == DefaultValue &&
          other.Format == Format &&
          other.Hidden == Hidden &&
          other.MultiSelect == MultiSelect &&
          other.Name == Name &&
          other.AllowNull == AllowNull;
      }
      return false;
    }

    return false;
  }

  public override int GetHashCode() => (Choices, ChoicesField, DisplayFormula, DefaultValue, Format, Hidden, MultiSelect, (Name, AllowNull)).GetHashCode();

  internal DatasourceParameter()
  {
  }

  public DatasourceParameter(string parametrizedTableName, string name, string defaultValue, DatasourceParameterType format = DatasourceParameterType.Text, bool multiSelect = false, List<string> choices = null, string choicesField = null, bool hidden = false, bool allowNull = false, string displayFormula = null)
  {
    ParametrizedTableName = parametrizedTableName;
    Name = name;
    DefaultValue = defaultValue;
    Format = format;
    MultiSelect = multiSelect;
    Choices = choices;
    ChoicesField = choicesField;
    Hidden = hidden;
    AllowNull = allowNull;
    DisplayFormula = displayFormula;
  }

  internal DatasourceParameter Clone()
  {
    var copy = (DatasourceParameter)MemberwiseClone();
    if (Choices != null)
      copy.Choices = new List<string>(Choices);
    return copy;
  }
}
