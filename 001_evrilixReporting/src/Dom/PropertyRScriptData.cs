using System.Collections.Generic;
using System.Drawing.Design;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
  /// <summary>
  /// Controls data panel script configuration.
  /// </summary>
  public class PropertyRScriptData : DomItem
  { 
  private CollectionRScriptEntryItems rscriptDataEntryItemCollection;

  public PropertyRScriptData(DomItem item) : base(item) 
    {
    }

  /// <summary>
  /// List of entries controlling export to R-Server.
  /// </summary>
  [LLReadOnlyDom]
  public CollectionRScriptEntryItems Entries
      {
      get
        {
        if (rscriptDataEntryItemCollection == null)
          { 
          rscriptDataEntryItemCollection = new CollectionRScriptEntryItems(GetObject("Entries"));
          rscriptDataEntryItemCollection.InitializeList();
          }
        return rscriptDataEntryItemCollection;
        }
      }
      
  /// <summary>
  /// R code to evaluate after the list has been exported and all local functions of the list have been evaluated.
  /// </summary>
  [LLProp(DefaultValue = "")]
  public string RSCode
    { 
    get
      {
      try
        {
        return GetProperty("RSCode");
        }
      catch (LL_UnknownProperty_Exception)
        {
        return string.Empty;
        }
      }
    set 
      {
      try { SetProperty("RSCode", value); } catch (LL_UnknownProperty_Exception) { };
      }
    }
  }
}
