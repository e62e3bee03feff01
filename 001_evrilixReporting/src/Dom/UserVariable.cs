using System;
using System.Drawing.Design;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
  {
  /// <summary>
  /// Defines the properties of an individual user variable.
  /// </summary>
  [Editor(typeof(CollectionBaseEditor), typeof(UITypeEditor))]
  [TypeConverter(typeof(LLPropertyCorrectPropertyConverter))]
  public class UserVariable : DomItem
    {
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    internal UserVariable() : base()
      {
      }
    internal UserVariable(DomItem item)
      : base(item)
      {
      }
    protected void Initialize(CollectionUserVariables userVariableCollection, int index)
      {
      DomItem newItem;

      newItem = userVariableCollection.NewItem(index);
      domHandle = newItem.Handle;
      SetParentComponent(newItem.Parent);
      userVariableCollection.Insert(index, this);
      }
    public UserVariable(CollectionUserVariables userVariableCollection)
      : base(userVariableCollection.DomItem, IntPtr.Zero)
      {
      Initialize(userVariableCollection, userVariableCollection.Count);
      }
    public UserVariable(CollectionUserVariables userVariableCollection, int index)
      : base(userVariableCollection.DomItem, IntPtr.Zero)
      {
      Initialize(userVariableCollection, index);
      }
    /// <summary>
    /// The formula which is evaluated once.
    /// </summary>
    [LLProp()]
    public string Contents
      {
      get
        {
        return GetProperty("Contents");
        }
      set     {
              SetProperty("Contents", value);
              }
      }
    /// <summary>
    /// The variable name which is used to access the variable.
    /// </summary>
    [LLProp()]
    public string Name
      {
      get
        {
        return GetProperty("Name");
        }
      set     {
              SetProperty("Name", value);
              }
      }
    }

  /// <summary>
  /// Defines the properties of an individual sum variable.
  /// </summary>
  [Editor(typeof(CollectionBaseEditor), typeof(UITypeEditor))]
  [TypeConverter(typeof(LLPropertyCorrectPropertyConverter))]
  public class SumVariable : DomItem
    {
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    internal SumVariable() : base()
      {
      }
    internal SumVariable(DomItem item)
      : base(item)
      {
      }
    protected void Initialize(CollectionSumVariables sumVariableCollection, int index)
      {
      DomItem newItem;

      newItem = sumVariableCollection.NewItem(index);
      domHandle = newItem.Handle;
      SetParentComponent(newItem.Parent);
      sumVariableCollection.Insert(index, this);
      }
    public SumVariable(CollectionSumVariables sumVariableCollection)
      : base(sumVariableCollection.DomItem, IntPtr.Zero)
      {
      Initialize(sumVariableCollection, sumVariableCollection.Count);
      }
    public SumVariable(CollectionSumVariables sumVariableCollection, int index)
      : base(sumVariableCollection.DomItem, IntPtr.Zero)
      {
      Initialize(sumVariableCollection, index);
      }
    /// <summary>
    /// The expression which is to be summed up.
    /// </summary>
    [LLProp()]
    public string Contents
      {
      get
        {
        return GetProperty("Contents");
        }
      set     {
              SetProperty("Contents", value);
              }
      }
    /// <summary>
    /// The name which is used to access the variable's value later on.
    /// </summary>
    [LLProp()]
    public string Name
      {
      get
        {
        return GetProperty("Name");
        }
      set     {
              SetProperty("Name", value);
              }
      }
    /// <summary>
    /// If enabled the sum value is rendered (additionally) on page space. By default this is false.
    /// </summary>
    [LLProp()]
    public string IsPageSum
      {
      get
        {
        return GetProperty("IsPageSum");
        }
      set     {
              SetProperty("IsPageSum", value);
              }
      }
    }
  }
