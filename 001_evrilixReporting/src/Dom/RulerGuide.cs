/*
 * Wraps one ruler guide with a catch range, a lock flag and a position. It is created either from
 * an existing DOM item or as a new entry of a CollectionRulerGuides, at the end or at a given
 * index. None of its properties catch LL_UnknownProperty_Exception, so such errors reach the
 * caller.
 */
using System;
using System.Drawing.Design;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
  /// <summary>
  /// Defines ruler guide (snap lines) for keep objects on a common line.
  /// </summary>
  [Editor(typeof(CollectionBaseEditor), typeof(UITypeEditor))]
  [TypeConverter(typeof(LLPropertyCorrectPropertyConverter))]
  public class RulerGuide : DomItem
  { 
  internal RulerGuide() : base()
    {
    }
  internal RulerGuide(DomItem item) : base(item)
    {
    }
  protected void Initialize(CollectionRulerGuides rulerGuideCollection, int index)
    {
    DomItem newItem;

    newItem = rulerGuideCollection.NewItem(index);
    domHandle = newItem.Handle;
    SetParentComponent(newItem.Parent);
    rulerGuideCollection.Insert(index, this);
    }

  public RulerGuide(CollectionRulerGuides rulerGuideCollection)
    : base(rulerGuideCollection.DomItem, IntPtr.Zero)
    {
    // Count as the index appends the guide; for example, with 2 guides it is placed at index 2.
    Initialize(rulerGuideCollection, rulerGuideCollection.Count);
    }
  public RulerGuide(CollectionRulerGuides rulerGuideCollection, int index)
    : base(rulerGuideCollection.DomItem, IntPtr.Zero)
    {
    Initialize(rulerGuideCollection, index);
    }

  /// <summary>
  /// Catch range in px
  /// </summary>
  [LLProp]
  public int CatchRangePixels
    {
    get   {
          // Convert.ToInt32 parses the stored text. Non-numeric text throws FormatException, and a
          // null string gives 0.
          return Convert.ToInt32(GetProperty("CatchRangePixels"));
          }
    set   {
          SetProperty("CatchRangePixels", value.ToString());
          }
    }
  /// <summary>
  /// Locked means the guide cannot be moved.
  /// </summary>
  [LLProp]
  public bool Locked
    {
    get   {
          // Only the exact text "True" counts as locked; any other value reads as false.
          return GetProperty("Locked") == "True";
          }
    set   {
          SetProperty("Locked", value ? "True" : "False");
          }
    }
  /// <summary>
  /// In drawing units
  /// </summary>
  [LLProp]
  public int Position
    {
    get   {
          return Convert.ToInt32(GetProperty("Position"));
          }
    set   {
          // The integer is stored as its decimal text and parsed back by the getter.
          SetProperty("Position", value.ToString());
          }
    }
  }

}
