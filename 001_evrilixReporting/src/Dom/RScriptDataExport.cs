/*
 * Wraps two kinds of R script items: the flags that choose which common values are exported, and
 * one entry of the variable export list. Flags are written as the strings "True" or "False" and
 * read back by exact comparison with "True". An entry created through a collection first binds to
 * the collection's DomItem with a zero handle. Initialize then asks the collection for a new item
 * at the index, adopts its handle and parent, and inserts the wrapper at that index.
 */
using System;
using System.Drawing.Design;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
  /// <summary>
  /// Controls common variables export - merges RScriptCommonChartColors, RScriptCommonNamedColors, RScriptCommonSchemeColors, RScriptCommonExtents.
  /// </summary>
  public class PropertyRScriptCommonVarExport : DomItem
  { 
  public PropertyRScriptCommonVarExport(DomItem item) : base(item) 
    {
    }

  /// <summary>
  /// Boolean flag stored as text; a missing name reads as false and a write to it is ignored.
  /// </summary>
  public bool RScriptCommonChartColors
    { 
      get
      {
      try
        {
        // The comparison is case-sensitive, so stored text such as "true" or "1" reads as false.
        return (GetProperty("RScriptCommonChartColors")=="True");
        }
      catch (LL_UnknownProperty_Exception)
        {
        return false;
        }
      }
      set 
        {
        try 
          { 
          // The value is written as the exact strings the getter compares against, so a round trip
          // keeps the value.
          SetProperty("RScriptCommonChartColors", (value ? "True" : "False")); 
          }
        catch (LL_UnknownProperty_Exception) 
          {
          // Ignore missing properties
          }
        }
    }
  public bool RScriptCommonExtents
    { 
      get
      {
      try
        {
        return (GetProperty("RScriptCommonExtents")=="True");
        }
      catch (LL_UnknownProperty_Exception)
        {
        return false;
        }
      }
      set 
        {
        try 
          { 
          SetProperty("RScriptCommonExtents", (value ? "True" : "False")); 
          }
        catch (LL_UnknownProperty_Exception) 
          {
          // Ignore missing properties
          }
        }
    }
  public bool RScriptCommonNamedColors
    { 
      get
      {
      try
        {
        return (GetProperty("RScriptCommonNamedColors")=="True");
        }
      catch (LL_UnknownProperty_Exception)
        {
        return false;
        }
      }
      set 
        {
        try 
          { 
          SetProperty("RScriptCommonNamedColors", (value ? "True" : "False")); 
          }
        catch (LL_UnknownProperty_Exception) 
          {
          // Ignore missing properties
          }
        }
    }
  public bool RScriptCommonSchemeColors
    { 
      get
      {
      try
        {
        return (GetProperty("RScriptCommonSchemeColors")=="True");
        }
      catch (LL_UnknownProperty_Exception)
        {
        return false;
        }
      }
      set 
        {
        try 
          { 
          SetProperty("RScriptCommonSchemeColors", (value ? "True" : "False")); 
          }
        catch (LL_UnknownProperty_Exception) 
          {
          // Ignore missing properties
          }
        }
    }  
  }

  /// <summary>
  /// Describes single entry of variables export menu
  /// </summary>
  public class RScriptDataEntryItem : DomItem
    {
      /// <summary>
      /// Until this runs, domHandle is the IntPtr.Zero passed to the base constructor. The steps
      /// run in order: NewItem supplies the handle, SetParentComponent links the parent, and only
      /// then Insert stores this wrapper at the same index.
      /// </summary>
      protected void Initialize(CollectionRScriptEntryItems rscriptEntryItemCollection, int index)
        {
        DomItem newItem;

        newItem = rscriptEntryItemCollection.NewItem(index);
        domHandle = newItem.Handle;
        SetParentComponent(newItem.Parent);
        // After this call, the wrapper in the collection and the item made by NewItem share one
        // handle.
        rscriptEntryItemCollection.Insert(index, this);
        }

      /// <summary>
      /// Wraps an existing item without creating or inserting anything in a collection.
      /// </summary>
      public RScriptDataEntryItem(DomItem item)
        : base(item)
        {
        }
      /// <summary>
      /// Appends by passing Count as the index. For example, with 3 entries the new one is created
      /// and inserted at index 3.
      /// </summary>
      public RScriptDataEntryItem(CollectionRScriptEntryItems rscriptEntryItemCollection)
        : base(rscriptEntryItemCollection.DomItem, IntPtr.Zero)
        {
        Initialize(rscriptEntryItemCollection, rscriptEntryItemCollection.Count);
        }
      /// <summary>
      /// Inserts at a chosen position. Range checks on index are left to NewItem and Insert.
      /// </summary>
      public RScriptDataEntryItem(CollectionRScriptEntryItems rscriptEntryItemCollection, int index)
        : base(rscriptEntryItemCollection.DomItem, IntPtr.Zero)
        {
        Initialize(rscriptEntryItemCollection, index);
        }
      
      /// <summary>
      /// If controls entry is active or not
      /// </summary>
      [LLProp(DefaultValue = true)]
      public bool Enabled
        { 
        get
          {
          try
            {
            // A missing "Enabled" reads as false, even though the LLProp attribute declares true
            // as its default.
            return (GetProperty("Enabled")=="True");
            }
          catch (LL_UnknownProperty_Exception)
            {
            return false;
            }
          }
        set 
          {
          try 
            { 
            SetProperty("Enabled", (value ? "True" : "False")); 
            }
          catch (LL_UnknownProperty_Exception) 
            {
            // Ignore missing properties
            }
          }
        }

      /// <summary>
      /// Expression delivering the value of the variable
      /// </summary>
      [LLProp(DefaultValue = "")]
      public string Formula
        { 
        get
          {
          try
            {
            return GetProperty("Formula");
            }
          catch (LL_UnknownProperty_Exception)
            {
            return string.Empty;
            }
          }
        set 
          {
          try { SetProperty("Formula", value); } catch (LL_UnknownProperty_Exception) { };
          }
        }
      /// <summary>
      /// Prefix, like SetVar in PLS
      /// </summary>
      [LLProp(DefaultValue = "")]
      public string Prefix
        { 
        get
          {
          try
            {
            return GetProperty("Prefix");
            }
          catch (LL_UnknownProperty_Exception)
            {
            return string.Empty;
            }
          }
        set 
          {
          try { SetProperty("Prefix", value); } catch (LL_UnknownProperty_Exception) { };
          }
        }
      /// <summary>
      /// If type is prefix(SetVar) or suffix.
      /// </summary>
      [LLProp(DefaultValue = true)]
      public bool PrefixType
        { 
        get
          {
          try
            {
            // Uses the same "True"/"False" text encoding as the other flags.
            return (GetProperty("PrefixType")=="True");
            }
          catch (LL_UnknownProperty_Exception)
            {
            return false;
            }
          }
        set 
          {
          try 
            { 
            SetProperty("PrefixType", (value ? "True" : "False")); 
            }
          catch (LL_UnknownProperty_Exception) 
            {
            // Ignore missing properties
            }
          }
        }
      /// <summary>
      /// Name of the variable to export in R. A prefix like ll_ is recommended to avoid conflicts with existing variables in the code.
      /// </summary>
      [LLProp(DefaultValue = "")]
      public string VarName
        { 
        get
          {
          try
            {
            // The name is returned as stored; nothing here checks it against R naming rules or
            // against other entries.
            return GetProperty("VarName");
            }
          catch (LL_UnknownProperty_Exception)
            {
            return string.Empty;
            }
          }
        set 
          {
          try { SetProperty("VarName", value); } catch (LL_UnknownProperty_Exception) { };
          }
        }
      }
}
