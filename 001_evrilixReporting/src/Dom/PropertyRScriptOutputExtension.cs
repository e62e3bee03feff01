/*
 * Holds three string settings for the output of an R script chart: Contents, RScriptOOPointsize
 * and RScriptOORes. Each getter returns an empty string when the underlying object does not know
 * the name. Each write to such a name is silently ignored.
 */
using System.Drawing.Design;
using System.Drawing;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
  /// <summary>
  /// Controls execution output type as image.
  /// </summary>
  public class PropertyRScriptOutputExtension : DomItem
  {
    /// <summary>
    /// Wraps the given DomItem. PropertyChartEngineRscript creates a new instance on every read of
    /// its RScriptOutputExtension property.
    /// </summary>
    public PropertyRScriptOutputExtension(DomItem item) : base(item) 
    {
    }

  /// <summary>
  /// Contents (could be gnuplot syntax.)
  /// </summary>
  [LLProp(DefaultValue = "")]
  public string Contents
    { 
    get
      {
      try
        {
        // The contents are returned as raw text with no parsing here.
        return GetProperty("Contents");
        }
      catch (LL_UnknownProperty_Exception)
        {
        return string.Empty;
        }
      }
    set 
      {
      try { SetProperty("Contents", value); } catch (LL_UnknownProperty_Exception) { };
      }
    }
  /// <summary>
  /// Font size.
  /// </summary>
  [LLProp(DefaultValue = "")]
  public string RScriptOOPointsize
    { 
    get
      {
      try
        {
        // The value stays a string, so any numeric check is left to whatever consumes it.
        return GetProperty("RScriptOOPointsize");
        }
      catch (LL_UnknownProperty_Exception)
        {
        return string.Empty;
        }
      }
    set 
      {
      try { SetProperty("RScriptOOPointsize", value); } catch (LL_UnknownProperty_Exception) { };
      }
    }
  /// <summary>
  /// Scale.
  /// </summary>
  [LLProp(DefaultValue = "")]
  public string RScriptOORes
    { 
    get
      {
      try
        {
        return GetProperty("RScriptOORes");
        }
      catch (LL_UnknownProperty_Exception)
        {
        return string.Empty;
        }
      }
    set 
      {
      try { SetProperty("RScriptOORes", value); } catch (LL_UnknownProperty_Exception) { };
      }
    }
  }

}
