using System;
using System.Drawing.Design;
using System.Drawing;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
  {
  /// <summary>
  /// Defines the basic properties of a signal item. Base class for SignalItem and SignalItemChart.
  /// </summary>
  [Editor(typeof(CollectionBaseEditor), typeof(UITypeEditor))]
  [TypeConverter(typeof(LLPropertyCorrectPropertyConverter))]
  public abstract class SignalItemBase : DomItem
    {
    internal SignalItemBase() : base()
      {
      }
    internal SignalItemBase(DomItem item)
      : base(item)
      {
      }
    /// <summary>
    /// Upper signal value.
    /// </summary>
    [LLProp()]
    public string Max
      {
      get
        {
        return GetProperty("Max");
        }
      set     {
              SetProperty("Max", value);
              }
      }
    /// <summary>
    /// Lower signal value.
    /// </summary>
    [LLProp()]
    public string Min
      {
      get
        {
        return GetProperty("Min");
        }
      set     {
              SetProperty("Min", value);
              }
      }
    }

  /// <summary>
  /// Defines the properties of a normal signal item. Derived from SignalItemBase including the Max and Min properties.
  /// </summary>
  [Editor(typeof(CollectionBaseEditor), typeof(UITypeEditor))]
  [TypeConverter(typeof(LLPropertyCorrectPropertyConverter))]
  public class SignalItem :SignalItemBase
    {
    internal SignalItem() : base()
      {
      }
    [EditorBrowsable(EditorBrowsableState.Never)]
    public SignalItem(DomItem item)
      : base(item)
      {
      }
    public SignalItem(DomCollectionBase<SignalItem> signalItemCollection)
      {
      Initialize(signalItemCollection, signalItemCollection.Count);
      }
    public SignalItem(DomCollectionBase<SignalItem> signalItemCollection, int index)
      {
      Initialize(signalItemCollection, index);
      }
    protected void Initialize(DomCollectionBase<SignalItem> signalItemCollection, int index)
      {
      DomItem newItem;

      newItem = signalItemCollection.NewItem(index);
      domHandle = newItem.Handle;
      SetParentComponent(newItem.Parent);
      signalItemCollection.Insert(index, this);
      }

    /// <summary>
    /// Color of the upper value.
    /// </summary>
    [LLProp()]
    public string MaxColor
      {
      get
        {
        return GetProperty("MaxColor");
        }
      set     {
              SetProperty("MaxColor", value);
              }
      }
    /// <summary>
    /// Color of the lower value.
    /// </summary>
    [LLProp()]
    public string MinColor
      {
      get
        {
        return GetProperty("MinColor");
        }
      set     {
              SetProperty("MinColor", value);
              }
      }
    }

  /// <summary>
  /// Describes the properties of a special signal chart item. Derived from SignalItemBase.
  /// </summary>
  [Editor(typeof(CollectionBaseEditor), typeof(UITypeEditor))]
  [TypeConverter(typeof(LLPropertyCorrectPropertyConverter))]
  public class SignalItemChart : SignalItemBase
    {
    [EditorBrowsable(EditorBrowsableState.Never)]
    public SignalItemChart(DomItem item)
      : base(item)
      {
      }
    public SignalItemChart(DomCollectionBase<SignalItemChart> signalItemCollection)
      {
      Initialize(signalItemCollection, signalItemCollection.Count);
      }
    public SignalItemChart(DomCollectionBase<SignalItemChart> signalItemCollection, int index)
      {
      Initialize(signalItemCollection, index);
      }
    protected void Initialize(DomCollectionBase<SignalItemChart> signalItemCollection, int index)
      {
      DomItem newItem;

      newItem = signalItemCollection.NewItem(index);
      domHandle = newItem.Handle;
      SetParentComponent(newItem.Parent);
      signalItemCollection.Insert(index, this);
      }

    /// <summary>
    /// Style of signal chart (BarHorizontal, BarVertical or Bullseye).
    /// </summary>
    [LLProp()]
    public string Appearance
      {
      get
        {
        return GetProperty("Appearance");
        }
      set     {
              SetProperty("Appearance", value);
              }
      }
    /// <summary>
    /// Background attributes of the signal chart.
    /// </summary>
    [LLReadOnlyProp()]
    public PropertyFillingWithBitmap Background
      {
      get
        {
        return new PropertyFillingWithBitmap(GetObject("Background"));
        }
      }
    }
  }
