/*
 * Gives access to a shape-file chart's shape definition, its X axis and its collection of Y axes.
 * The Y axis collection is created on first access and kept for the life of this wrapper, while
 * the other getters build a new wrapper on each call.
 */
namespace evrilix.Reporting.Dom
{
  using System.Drawing.Design;
  using System.ComponentModel;
	
  public class PropertyChartEngineShapeFile : PropertyChartEngineBase
	{

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal PropertyChartEngineShapeFile() : base(LlChartType.ShapeFile)
		{
        }

    public PropertyChartEngineShapeFile(PropertyChartEngineBase item) : base(LlChartType.ShapeFile, item)
		{
        }
        #region Properties
  public PropertyShapeDefinition ShapeDefinition
          {
          get
                {
                return new PropertyShapeDefinition(GetObject("ShapeDefinition"));
                }
          }

  public PropertyShapeXAxis XAxis
          {
          get
                {
                if (IsGhostMode)
                    return GetObject("XAxis") as PropertyShapeXAxis;
                else
                    return new PropertyShapeXAxis(GetObject("XAxis"));
                }
          internal set
                {
                ReplaceObject ("XAxis", value);
                }
          }
    /// <summary>
    /// Cache for YAxes; it stays null until the first read.
    /// </summary>
    CollectionPropertyShapeAxis _YAxes;
    public CollectionPropertyShapeAxis  YAxes
        {
          get
                {
            // InitializeList runs only once, right after the collection is created. Later reads
            // return the same cached instance, so the list is not refreshed from the underlying
            // object.
            if (_YAxes == null)
            { 
                _YAxes = new CollectionPropertyShapeAxis (GetObject ("YAxes")); 
                _YAxes.InitializeList ();
            }
            return _YAxes;
                }
          }
        #endregion
    }
}
