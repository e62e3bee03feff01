namespace evrilix.Reporting.Dom
{
  using System.Drawing.Design;
  using System.ComponentModel;

  /// <summary>
  /// Controls in general an Rscript chart.
  /// </summary>
  public class PropertyChartEngineRscript : PropertyChartEngineBase
    {
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineRscript() : base(LlChartType.Rscript)
      {
      }
    public PropertyChartEngineRscript(PropertyChartEngineBase item) : base(LlChartType.Rscript, item)
      {
      }
  #region Properties
    
    /// <summary>
    /// Gives choice controlling if the chart is shown as RData for sampling only
    /// </summary>
    public string DataSamplesForDesigner 
      { 
      get
        {
        try
          {
          return GetProperty("DataSamplesForDesigner");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("DataSamplesForDesigner", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
    
    /// <summary>
    /// Timeout for Rscript execution.
    /// </summary>
    public string RScriptTimeoutMS 
      { 
      get
        {
        try
          {
          return GetProperty("RScriptTimeoutMS");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("RScriptTimeoutMS", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
    /// <summary>
    /// Enables that in the preview the chart is already executed after changing the R script.
    /// </summary>
    public bool RScriptEnableRealtimePreview 
      {
      get
        {
        try
          {
          return GetProperty("RScriptEnableRealtimePreview") == "True";
          }
      catch (LL_UnknownProperty_Exception)
        {
        return false;
        }
      }
      set 
        {
        try { SetProperty("RScriptEnableRealtimePreview", value ? "True" : "False"); } catch (LL_UnknownProperty_Exception) { };
        }
      }

    /// <summary>
    /// Configures the variables to be exported and the R code to execute.
    /// </summary>
    [LLReadOnlyDom]
    public PropertyRScriptData RScriptData
      {
      get
        {
        return new PropertyRScriptData(GetObject("RScriptData"));
        }
      }
    /// <summary>
    /// Controls the type and options of the output of the R script.
    /// </summary>
    [LLReadOnlyDom]
    public PropertyRScriptOutputExtension RScriptOutputExtension
      {
      get
        {
        return new PropertyRScriptOutputExtension(GetObject("RScriptOutputExtension"));
        }
      }

    /// <summary>
    /// Common variables to export for example all colors, text style attributes.
    /// </summary>
    [LLReadOnlyDom]
    public PropertyRScriptCommonVarExport RScriptCommonVarExport
      {
      get
        {
        return new PropertyRScriptCommonVarExport(GetObject("RScriptCommonVarExport"));
        }
      }      
  #endregion
  };
}
