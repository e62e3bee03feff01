/*
 * Exposes radar chart settings as typed properties that read and write named values and
 * sub-objects through the inherited GetProperty, SetProperty, GetObject and ReplaceObject calls.
 * The base class holds the settings shared by the radar variants. PropertyChartEngineRadar adds a
 * category Y axis and a value Z axis, while the simple variant reads its one value axis from
 * "YAxes" instead. Each concrete class passes its own LlChartType to the base constructor, so the
 * chart type is fixed when the wrapper is built. Scalar settings are plain strings: an unknown
 * name reads as an empty string, and a write to it is dropped.
 */
#region Namespace and using declarations
namespace evrilix.Reporting.Dom
  {
  using System.ComponentModel;
  #endregion

  /// <summary>
  /// Configures the radar chart type.
  /// </summary>
  public class PropertyChartEngineRadarBase : PropertyChartEngineBase
	  {
    #region Constructors
    /// <summary>
    /// Hidden from the property grid and from IntelliSense. The radar subclasses call it with the
    /// chart type they represent.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineRadarBase(LlChartType chartType) : base(chartType)
      {
      }
    /// <summary>
    /// Wraps an existing engine item under the given radar chart type. Both arguments are handed to
    /// the base constructor unchanged.
    /// </summary>
    internal PropertyChartEngineRadarBase(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item)    
      {
      }
    #endregion

    #region Properties

    /// <summary>
    /// Minimum Scale value for the circle center.
    /// </summary>
    public string RadarCenterMinimumValue
      { 
      // Reads the named value. If it raises LL_UnknownProperty_Exception, the getter returns
      // string.Empty instead, so a caller cannot tell an unknown name from an empty value.
      get
        {
        try
          {
          return GetProperty("RadarCenterMinimumValue");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      // A write to an unknown name is discarded without any error reaching the caller, so nothing
      // is stored.
      set 
        {
        try { SetProperty("RadarCenterMinimumValue", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
    /// <summary>
    /// Set for userdrawn circular scales or false for rectangular scales.
    /// </summary>
    public string RadarCircularMode 
      { 
      get
        {
        try
          {
          return GetProperty("RadarCircularMode");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("RadarCircularMode", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
    /// <summary>
    /// Automatically fills missing value points.
    /// </summary>
    public string RadarForceAutoZeroValues 
      { 
      get
        {
        try
          {
          return GetProperty("RadarForceAutoZeroValues");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("RadarForceAutoZeroValues", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
    /// <summary>
    /// Has no doc comment but follows the same pattern as the settings above: an unknown name reads
    /// as an empty string and a write to it is ignored.
    /// </summary>
    public string RadarForceCentered 
      { 
      get
        {
        try
          {
          return GetProperty("RadarForceCentered");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("RadarForceCentered", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
    /// <summary>
    /// Same read and write pattern; the text is passed through as given and is not parsed here.
    /// </summary>
    public string RadarRotateClockwise 
      { 
      get
        {
        try
          {
          return GetProperty("RadarRotateClockwise");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("RadarRotateClockwise", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
    /// <summary>
    /// Rotation of the y-scale against the circle.
    /// </summary>
    public string RadarRotationDelta
      { 
      get
        {
        try
          {
          return GetProperty("RadarRotationDelta");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("RadarRotationDelta", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }

    /// <summary>
    /// Chart filling for radar chart
    /// </summary>
    public PropertyFilling Filling
      { 
      // Builds a new PropertyFilling wrapper on every read. Unlike the string settings there is no
      // catch here, so an LL_UnknownProperty_Exception raised while fetching "Filling" is not
      // turned into null.
      get
        {
        return new PropertyFilling(GetObject("Filling"));
        }
      }

    /// <summary>
    /// The category-scale (x-coordinate).
    /// </summary>
    public PropertyCategoryAxisXRadar XAxis
      {
      get
        {
        try
          {
          // In ghost mode the stored object is cast with as, which yields null if it is not a
          // PropertyCategoryAxisXRadar. Otherwise a new wrapper is built on each read, so two
          // reads give two different instances.
          if (IsGhostMode)
            return GetObject("XAxis") as PropertyCategoryAxisXRadar;
          else
            return new PropertyCategoryAxisXRadar(GetObject("XAxis"));
          }
        catch (LL_UnknownProperty_Exception)
          {
          // An unknown "XAxis" reads as null, so callers must check before using the axis.
          return null;
          }
        }
      // Only code in this assembly can swap the axis. ReplaceObject puts the given wrapper in
      // place of the current "XAxis" object.
      internal set
        {
        ReplaceObject("XAxis", value);
        }
      }

    #endregion
    }

  /// <summary>
  /// Configures the radar chart type.
  /// </summary>
  public class PropertyChartEngineRadar : PropertyChartEngineRadarBase
	  {
    #region Constructors
    /// <summary>
    /// Hidden from designers. The clustered, stacked and relative stacked radar classes pass their
    /// own chart type here.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineRadar(LlChartType chartType) : base(chartType)
      {
      }
    internal PropertyChartEngineRadar(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item)     
      {
      }
    #endregion

    #region Properties

    /// <summary>
    /// The value-scale (z-coordinate).
    /// </summary>
    public PropertyValueAxisRadar ZAxis
      {
      get
        {
        try
          {
          // The value axes sit in an object named "ZAxes". Outside ghost mode that object is
          // wrapped as an array and only element 0 is returned, so this property reaches just the
          // first value axis. In ghost mode the object is cast directly to a single axis.
          if (IsGhostMode)
            return (GetObject("ZAxes")) as PropertyValueAxisRadar;
          else
            return  ( new PropertyValueAxisArrayRadar(GetObject("ZAxes")))[0];
          }
        catch (LL_UnknownProperty_Exception)
          {
          // An unknown "ZAxes" reads as null rather than throwing.
          return null;
          }
        }
      // Replaces the whole "ZAxes" object with the single axis given, the same shape the
      // ghost-mode getter expects.
      internal set
        {
        ReplaceObject("ZAxes", value);
        }
      }



    /// <summary>
    /// The category-scale (y-coordinate).
    /// </summary>
    public PropertyCategoryAxisYRadar YAxis
      {
      get
        {
        try
          {
          // Same scheme as XAxis: a cast in ghost mode, otherwise a new PropertyCategoryAxisYRadar
          // wrapper on each read.
          if (IsGhostMode)
            return GetObject("YAxis") as PropertyCategoryAxisYRadar;
          else
            return new PropertyCategoryAxisYRadar(GetObject("YAxis"));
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
    #endregion

    }
  /// <summary>
  /// Configures the radar simple chart type.
  /// </summary>
  public class PropertyChartEngineRadarSimple : PropertyChartEngineRadarBase
	  {
    #region Constructors
    /// <summary>
    /// Fixes the type to LlChartType.RadarSimple, so callers supply no chart type.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineRadarSimple() : base(LlChartType.RadarSimple)
      {
      }
    /// <summary>
    /// Public, unlike the parameterless constructor, so outside code can wrap an existing engine
    /// item as a simple radar chart.
    /// </summary>
    public PropertyChartEngineRadarSimple(PropertyChartEngineBase item) : base(LlChartType.RadarSimple, item)
        {
      }
    #endregion

    #region Properties

    /// <summary>
    /// The value-scale (y-coordinate).
    /// </summary>
    public PropertyValueAxisRadar YAxis
      {
      get
        {
        try
          {
          // In this variant the value axis is read from "YAxes", and the class has no category Y
          // axis. Index 0 of the wrapped array is returned.
          if (IsGhostMode)
            return GetObject("YAxes") as PropertyValueAxisRadar;
          else
            return (
                      new PropertyValueAxisArrayRadar(GetObject("YAxes"))
                    )[0];
          }
        catch (LL_UnknownProperty_Exception)
          {
          return null;
          }
        }
      internal set
        {
        ReplaceObject("YAxes", value);
        }
      }
    #endregion
    }
  /// <summary>
  /// Configures the radar clustered chart type.
  /// </summary>
  public class PropertyChartEngineRadarClustered : PropertyChartEngineRadar
	  {
    #region Constructors
    /// <summary>
    /// Inherits XAxis, YAxis and ZAxis from PropertyChartEngineRadar and only fixes the type to
    /// LlChartType.RadarClustered.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineRadarClustered() : base(LlChartType.RadarClustered)
      {
      }
    public PropertyChartEngineRadarClustered(PropertyChartEngineBase item) : base(LlChartType.RadarClustered, item)
        {
      }
    #endregion

    #region Properties
    /// <summary>
    /// Renders lines for radar-clustered charts that are hidden behind other chart lines.
    /// </summary>
    public string RadarDrawHiddenLines
      { 
      get
        {
        try
          {
          // Among the radar classes shown, only the clustered one exposes this setting; the
          // stacked classes do not.
          return GetProperty("RadarDrawHiddenLines");
          }
        catch (LL_UnknownProperty_Exception)
          {
          return string.Empty;
          }
        }
      set 
        {
        try { SetProperty("RadarDrawHiddenLines", value); } catch (LL_UnknownProperty_Exception) { };
        }
      }
    #endregion
    }

  /// <summary>
  /// Configures the radar stacked chart type.
  /// </summary>
  public class PropertyChartEngineRadarStacked : PropertyChartEngineRadar
	  {
    #region Constructors
    /// <summary>
    /// Adds no members of its own; it differs from PropertyChartEngineRadar only by fixing
    /// LlChartType.RadarStacked.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineRadarStacked() : base(LlChartType.RadarStacked)
      {
      }
    public PropertyChartEngineRadarStacked(PropertyChartEngineBase item) : base(LlChartType.RadarStacked, item)
        {
      }
    #endregion
    }

  /// <summary>
  /// Configures the radar stacked relative chart type.
  /// </summary>
  public class PropertyChartEngineRadarStackedRelative : PropertyChartEngineRadar
	  {
    #region Constructors
    /// <summary>
    /// Adds no members of its own; it only fixes LlChartType.RadarStackedRelative.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineRadarStackedRelative() : base(LlChartType.RadarStackedRelative)
      {
      }
    public PropertyChartEngineRadarStackedRelative(PropertyChartEngineBase item) : base(LlChartType.RadarStackedRelative, item)
        {
      }
    #endregion
    }
}
