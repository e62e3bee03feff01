/*
 * Wraps treemap chart settings the same way as the other chart engines: string values go through
 * GetProperty and SetProperty, and sub-objects through GetObject. The base class holds filling,
 * algorithm, light factor, X axis and sorting. The single variant adds one value axis taken from
 * "YAxes". The clustered variant adds a category Y axis plus a value axis taken from "ZAxes". Both
 * concrete classes have only internal constructors, which fix LlChartType.TreeMapSimple or
 * LlChartType.TreeMapClustered.
 */
namespace evrilix.Reporting.Dom
{
  using System.Drawing.Design;
  using System.Drawing;
  using System.ComponentModel;

  /// <summary>
  /// Configures a treemap chart.
  /// </summary>
  public class PropertyChartEngineTreeMapBase : PropertyChartEngineBase
  {
    #region Constructors
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineTreeMapBase(LlChartType chartType) : base(chartType)
      {
      }
    internal PropertyChartEngineTreeMapBase(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item)
      {
      }
    #endregion

    #region Properties
    /// <summary>
    /// Color and other style attributes of treemaps.
    /// </summary>
    public PropertyFilling Filling
      {      
      get
        {
        try
          {
          // Unlike the radar Filling, an unknown "Filling" is caught here and reads as null.
          return new PropertyFilling(GetObject("Filling"));
          }
        catch (LL_UnknownProperty_Exception)
          {
          return null;
          }
        }
      }

    /// <summary>
    /// Has no doc comment. An unknown name reads as an empty string and a write to it is dropped;
    /// the text is not checked here.
    /// </summary>
    public string TreemapAlgorithm
      { 
      get
        {
        try
          {
          return GetProperty("TreemapAlgorithm");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("TreemapAlgorithm", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
    /// <summary>
    /// Contrast of cells in percent this can be used to limit the number of colors by grouping several cells around the value axis (100%)
    /// </summary>
    public string TreemapLightFactor 
      { 
      get
        {
        try
          {
          return GetProperty("TreemapLightFactor");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("TreemapLightFactor", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }

    /// <summary>
    /// Controls the category-scale (x-coordinate).
    /// </summary>
    public PropertyCategoryAxisXTreeMap XAxis
      {
      get
        {
        try
          {
          // Ghost mode casts the stored object, giving null if it is of another type. Otherwise
          // each read builds a new PropertyCategoryAxisXTreeMap wrapper.
          if (IsGhostMode)
            return GetObject("XAxis") as PropertyCategoryAxisXTreeMap;
          else
            return new PropertyCategoryAxisXTreeMap(GetObject("XAxis"));
          }
        catch (LL_UnknownProperty_Exception)
          {
          return null;
          }
        }
      // Restricted to this assembly; ReplaceObject swaps the whole "XAxis" object for the given
      // wrapper.
      internal set
        {
        ReplaceObject("XAxis", value);
        }
      }

    /// <summary>
    /// Has no doc comment and uses the same string pattern; the value is passed through as raw
    /// text.
    /// </summary>
    public string Sorted
      { 
      get
        {
        try
          {
          return GetProperty("Sorted");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("Sorted", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
      #endregion
    };

  /// <summary>
  /// The single treemap maps to LlChartType.TreeMapSimple and adds only a value axis to the base
  /// settings.
  /// </summary>
  public class PropertyChartEngineTreeMapSingle : PropertyChartEngineTreeMapBase
  {
    #region Constructors
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineTreeMapSingle() : base(LlChartType.TreeMapSimple)
      {
      }
    internal PropertyChartEngineTreeMapSingle(PropertyChartEngineBase item) : base(LlChartType.TreeMapSimple, item)
      {
      }
    #endregion

    #region Properties
    /// <summary>
    /// Controls the the value-scale (area).
    /// </summary>
    public PropertyValueAxisTreeMap YAxis
      {
      get
        {
        // There is no try block here, so a failure while fetching "YAxes" is not turned into null
        // as it is for XAxis. Outside ghost mode, element 0 of the wrapped array is the only value
        // axis returned.
        if (IsGhostMode)
          return GetObject("YAxes") as PropertyValueAxisTreeMap;
        else
          return (
                    new PropertyValueAxisArrayTreeMap(GetObject("YAxes"))
                  )[0];
        }
      internal set
        {
        ReplaceObject("YAxes", value);
        }
      }
      #endregion
    };

  /// <summary>
  /// The clustered treemap adds both a category Y axis and a value Z axis to the base settings.
  /// </summary>
  public class PropertyChartEngineTreeMapClustered : PropertyChartEngineTreeMapBase
  {
    #region Constructors
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineTreeMapClustered() : base(LlChartType.TreeMapClustered)
      {
      }
    internal PropertyChartEngineTreeMapClustered(PropertyChartEngineBase item) : base(LlChartType.TreeMapClustered, item)
      {
      }
    #endregion

    #region Properties
    /// <summary>
    /// Controls the category-scale (y-coordinate).
    /// </summary>
    public PropertyCategoryAxisYTreeMap YAxis
      {
      get
        {
        try
          {
          // An unknown "YAxis" reads as null. Ghost mode casts the object, while normal mode
          // builds a new wrapper.
          if (IsGhostMode)
            return GetObject("YAxis") as PropertyCategoryAxisYTreeMap;
          else
            return new PropertyCategoryAxisYTreeMap(GetObject("YAxis"));
          }
        catch (LL_UnknownProperty_Exception)
          {
          return null;
          }
        }
      internal set
        {
        ReplaceObject("YAxis", value);
        }
      }

    /// <summary>
    /// Controls the value-scale (area).
    /// </summary>
    public PropertyValueAxisTreeMap ZAxis
      {
      get
        {
        // Same as the single variant's YAxis but read from "ZAxes", again without a catch,
        // returning element 0 outside ghost mode.
        if (IsGhostMode)
          return GetObject("ZAxes") as PropertyValueAxisTreeMap;
        else
          return (
                    new PropertyValueAxisArrayTreeMap(GetObject("ZAxes"))
                  )[0];
        }
      internal set
        {
        ReplaceObject("ZAxes", value);
        }
      }
      #endregion
    };
}
