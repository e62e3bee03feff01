using System;
using System.Drawing.Design;
using System.Drawing;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
  {
  /// <summary>
  /// Defines a text item.
  /// </summary>
  [Editor(typeof(CollectionBaseEditor), typeof(UITypeEditor))]
  [TypeConverter(typeof(LLPropertyCorrectPropertyConverter))]
  public class TextItem : DomItem, IDomItemWithOutputFormatter
    {
    internal TextItem() : base()
      {
      }
    internal TextItem(DomItem item)
      : base(item)
      {
      }
    protected void Initialize(CollectionTextItems textRegionCollection, int index)
      {
      DomItem newItem;

      newItem = textRegionCollection.NewItem(index);
      domHandle = newItem.Handle;
      SetParentComponent(newItem.Parent);
      textRegionCollection.Insert(index, this);
      }

    public TextItem(CollectionTextItems textRegionCollection)
      : base(textRegionCollection.DomItem, IntPtr.Zero)
      {
      Initialize(textRegionCollection, textRegionCollection.Count);
      }
    public TextItem(CollectionTextItems textRegionCollection, int index)
      : base(textRegionCollection.DomItem, IntPtr.Zero)
      {
      Initialize(textRegionCollection, index);
      }

    /// <summary>
    /// Contents of the text item.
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
    /// Output formatter of the text item.
    /// </summary>
    [LLReadOnlyProp()]
    public PropertyOutputFormatterBase OutputFormatter
      {
      get
        {
        try
          {
          return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter")));
          }
        catch (LL_UnknownProperty_Exception)
          {
          return null;
          }
        }
      internal set
        {
        ReplaceObject("OutputFormatter", value);
        }
      }
    /// <summary>
    /// Size of the text item
    /// </summary>
    /// <remarks>The default size can be calculated by application of ll_objecthandling_get_reqsize method</remarks>
    [LLProp()]
    public string Size
      {
      get
        {
        return GetProperty("Size");
        }
      set     {
              SetProperty("Size", value);
              }
      }
    /// <summary>
    /// Condition given as boolean expression
    /// </summary>
    [LLProp()]
    public string Condition
      {
      get
        {
        return GetProperty("Condition");
        }
      set     {
              SetProperty("Condition", value);
              }
      }
    /// <summary>
    /// Could be set to: ll_rotation_nothing (no rotation), ll_rotation_90_cw (90 degrees clockwise), ll_rotation_90_ccw (90 degrees counter clockwise) and ll_rotation_180 (180 degrees = upside down)
    /// </summary>
    [LLProp()]
    public string Rotation
      {
      get
        {
        return GetProperty("Rotation");
        }
      set     {
              SetProperty("Rotation", value);
              }
      }
    /// <summary>
    /// Background color and attributes of the text item.
    /// </summary>
    [LLProp()]
    [LLReadOnlyDom()]
    public PropertyTextItemBackground Background
      {
      get
        {
        return new PropertyTextItemBackground(GetObject("Background"));
        }
      }
    /// <summary>
    /// Font attributes of the text item.
    /// </summary>
    [LLReadOnlyProp()]
    public PropertyFontExt Font
      {
      get
        {
        return new PropertyFontExt(GetObject("Font"));
        }
      }
    /// <summary>
    /// Position and stretch attributes of the text item.
    /// </summary>
    [LLReadOnlyProp()]
    public PropertyPosition Position
      {
      get
        {
        return new PropertyPosition(GetObject("Position"));
        }
      }
    }
  }
