/*
 * Exposes chart-title and category-axis settings as typed wrappers over DomItem, plus indexers
 * over arrays of value axes. Shared axis members sit in an abstract base, and narrower ones sit in
 * subclasses for bar-style, radar and tree-map axes; pie and funnel axes stand alone. Each class
 * reads string keys with GetProperty and nested parts with GetObject, wrapped anew on every read.
 * Several accessors catch LL_UnknownProperty_Exception and either return null or drop the write.
 * Callers must therefore handle null sub-objects and cannot rely on those setters to report a
 * missing key.
 */
namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Chart title text and font, plus an output formatter exposed through
    /// IDomItemWithOutputFormatter.
    /// </summary>
    public class PropertyChartTitle : DomItem, IDomItemWithOutputFormatter
    {
        internal PropertyChartTitle() { }
        internal PropertyChartTitle(DomItem item) : base(item) { }
    
        
        public string Contents
        {
            get { return GetProperty("Contents", true); }
            set { SetProperty("Contents", value); }
        }

        public PropertyFontExt Font
        {
            get { return new PropertyFontExt(GetObject("Font", true)); }
        }

        /// <summary>
        /// Reads the nested "OutputFormatter" object as a plain PropertyOutputFormatterBase and
        /// returns whatever Helper.SafeFormatterCast makes of it. The setter is internal and
        /// replaces the whole sub-object through ReplaceObject rather than editing its keys.
        /// </summary>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter", true))); }
            internal set { ReplaceObject("OutputFormatter", value); }
        }
    }


    /// <summary>
    /// Derives from DomItem directly, not from the axis base, so it declares its own Value, Filter
    /// and Sorted. Unlike in that base, Value and Filter here are read with true and written
    /// without catching exceptions.
    /// </summary>
    public class PropertyCategoryAxisPie : DomItem
    {
        internal PropertyCategoryAxisPie() { }
        internal PropertyCategoryAxisPie(DomItem item) : base(item) { }
    

        public PropertyChartLabelPie CoordinateLabelPie
        {
            get { return new PropertyChartLabelPie(GetObject("CoordinateLabelPie", true)); }
        }

        public PropertyChartLabelCoordinateOthers CoordinateLabelOthers
        {
            get { return new PropertyChartLabelCoordinateOthers(GetObject("CoordinateLabelOthers", true)); }
        }

        public CoordinateLabelPlacement CoordinateLabelPlacement
        {
            get { return new CoordinateLabelPlacement(GetObject("CoordinateLabelPlacement", true)); }
        }

        public string MinimumPercentage
        {
            get { return GetProperty("MinimumPercentage", true); }
            set { SetProperty("MinimumPercentage", value); }
        }
        /// <summary>
        /// Read with false, but unlike the same key on PropertyCategoryAxisBase, this setter
        /// catches nothing. MaxEntriesForArcs below behaves the same way.
        /// </summary>
        public string SamplesForDesigner
        {
            get { return GetProperty("SamplesForDesigner", false); }
            set { SetProperty("SamplesForDesigner", value); }
        }
        public string MaxEntriesForArcs
        {
            get { return GetProperty("MaxEntriesForArcs", false); }
            set { SetProperty("MaxEntriesForArcs", value); }
        }
        public string Sorted
        {
            get { return GetProperty("Sorted", true); }
            set { SetProperty("Sorted", value); }
        }
        public string Value
        {
            get { return GetProperty("Value", true); }
            set { SetProperty("Value", value); }
        }
        public string Filter
        {
            get { return GetProperty("Filter", true); }
            set { SetProperty("Filter", value); }
        }
    }

    /// <summary>
    /// Shared root of the bar-style, radar and tree-map axes. It is abstract and has internal
    /// constructors, so only subclasses in this assembly create instances.
    /// </summary>
    public abstract class PropertyCategoryAxisBase : DomItem
    {
        internal PropertyCategoryAxisBase() { }
        internal PropertyCategoryAxisBase(DomItem item) : base(item) { }
    

        public PropertyChartLabelCoordinate CoordinateLabel
        {
            get { return new PropertyChartLabelCoordinate(GetObject("CoordinateLabel", true)); }
        }

        public CoordinateLabelPlacement CoordinateLabelPlacement
        {
            get { return new CoordinateLabelPlacement(GetObject("CoordinateLabelPlacement", true)); }
        }
    
        public string SamplesForDesigner
        {
            get { return GetProperty("SamplesForDesigner", false); }
            set { try { SetProperty("SamplesForDesigner", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        public string SourceMode
        {
            get { return GetProperty("SourceMode", true); }
            set { SetProperty("SourceMode", value); }
        }

        /// <summary>
        /// Filter and Value are read with false, and their writes swallow
        /// LL_UnknownProperty_Exception. Setting either on an axis whose item lacks the key is
        /// therefore silently ignored.
        /// </summary>
        public string Filter
        {
            get { return GetProperty("Filter", false); }
            set { try { SetProperty("Filter", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        public string Value
        {
            get { return GetProperty("Value", false); }
            set { try { SetProperty("Value", value); } catch (LL_UnknownProperty_Exception) { } }
        }
        
        /// <summary>
        /// The getter turns both LL_InvalidOperation_Exception and LL_UnknownProperty_Exception
        /// into null, so null means the value could not be read. The setter catches nothing, so any
        /// exception from SetProperty reaches the caller.
        /// </summary>
        public string RoundLimits
        {
            get { try { return GetProperty("RoundLimits", true); } catch (LL_InvalidOperation_Exception) { return null; } catch (LL_UnknownProperty_Exception) { return null; } }
            set { SetProperty("RoundLimits", value); }
        }
    }
    
    /// <summary>
    /// Radar axis that adds Sorted, Label and Rows to the shared base, but has no grid lines or
    /// tickmark color.
    /// </summary>
    public class PropertyCategoryAxisYRadar : PropertyCategoryAxisBase
    {
        internal PropertyCategoryAxisYRadar() { }
        internal PropertyCategoryAxisYRadar(DomItem item) : base(item) { }


        public string Sorted
        {
            get { return GetProperty("Sorted", false); }
            set { try { SetProperty("Sorted", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        public PropertyChartLabel Label
        {
            get { return new PropertyChartLabel(GetObject("Label", true)); }
        }

        /// <summary>
        /// Each read builds a new CollectionChartRows over the "Rows" object and returns it only
        /// after InitializeList has run. Two reads therefore give two separate collections.
        /// </summary>
        public CollectionChartRows Rows
        {
            get { CollectionChartRows c = new CollectionChartRows(GetObject("Rows", true)); c.InitializeList(); return c; }
        }
    }

    /// <summary>
    /// Adds tickmark, grid-line and label members for bar-style X and Y axes. Because it is
    /// abstract, any instance is one of its subclasses, such as PropertyCategoryAxisX or
    /// PropertyCategoryAxisY.
    /// </summary>
    public abstract class PropertyCategoryAxis : PropertyCategoryAxisBase
    {
        [System.ComponentModel.Browsable(false), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyCategoryAxis() { }
        internal PropertyCategoryAxis(DomItem item) : base(item) { }

        public string Sorted
        {
            get { return GetProperty("Sorted", false); }
            set { try { SetProperty("Sorted", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        public string IntermediateTickCount
        {
            get { return GetProperty("IntermediateTickCount", false); }
            set { try { SetProperty("IntermediateTickCount", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        public string TickmarkColor
        {
            get { return GetProperty("TickmarkColor", false); }
            set { SetProperty("TickmarkColor", value); }
        }

        /// <summary>
        /// Returns null instead of throwing when GetObject raises LL_UnknownProperty_Exception, so
        /// callers must check for null. Any other exception still propagates.
        /// </summary>
        public PropertyGridLines GridLines
        {
            get
            {
                try
                {
                    return new PropertyGridLines(GetObject("GridLines", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }
        public PropertyChartLabel Label
        {
            get { return new PropertyChartLabel(GetObject("Label", true)); }
        }
    }
    

    /// <summary>
    /// Holds a post-processing Mode and Count as bare keys, both read with true and written without
    /// exception handling.
    /// </summary>
    public class PropertyPostProcessing : DomItem
    {
        public PropertyPostProcessing(DomItem item) : base(item) { }
        
        public string Mode
        {
            get { return GetProperty("Mode", true); }
            set { SetProperty("Mode", value); }
        }
        public string Count
        {
            get { return GetProperty("Count", true); }
            set { SetProperty("Count", value); }
        }
    }


    public class PropertyLineSmoothing : DomItem
    {
        public PropertyLineSmoothing(DomItem item) : base(item) { }
        
        public string SmoothingType
        {
            get { return GetProperty("SmoothingType", true); }
            set { SetProperty("SmoothingType", value); }
        }
        
        public string MaximumSupportPoints
        {
            get { return GetProperty("MaximumSupportPoints", true); }
            set { SetProperty("MaximumSupportPoints", value); }
        }
    }
    
    /// <summary>
    /// Contents and LineTypeOverride are read with false and drop LL_UnknownProperty_Exception on
    /// write.
    /// </summary>
    public class PropertyVisual : DomItem
    {
        public PropertyVisual(DomItem item) : base(item) { }
        
        public string Contents
        {
            get { return GetProperty("Contents", false); }
            set { try { SetProperty("Contents", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Uses the same null-on-unknown pattern as GridLines, so an item with no "LineSmoothing"
        /// object yields null rather than an exception.
        /// </summary>
        public PropertyLineSmoothing LineSmoothing
        {
            get
            {
                try
                {
                    return new PropertyLineSmoothing(GetObject("LineSmoothing", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        public string LineTypeOverride
        {
            get { return GetProperty("LineTypeOverride", false); }
            set { try { SetProperty("LineTypeOverride", value); } catch (LL_UnknownProperty_Exception) { } }
        }
    }
    
    public class PropertyCategoryAxisY : PropertyCategoryAxis
    {
        [System.ComponentModel.Browsable(false), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyCategoryAxisY() { }
        internal PropertyCategoryAxisY(DomItem item) : base(item) { }
        
        /// <summary>
        /// Builds and initializes a new rows collection on every read, the same way as the radar
        /// axis.
        /// </summary>
        public CollectionChartRows Rows
        {
            get { CollectionChartRows c = new CollectionChartRows(GetObject("Rows", true)); c.InitializeList(); return c; }
        }
    }

    /// <summary>
    /// Derives from the shared base, not PropertyCategoryAxis, so it declares its own GridLines and
    /// adds MaxEntryCount. Both return null when the key is unknown, and this class has only the
    /// item constructor.
    /// </summary>
    public class PropertyCategoryAxisYTreeMap : PropertyCategoryAxisBase
    {
        internal PropertyCategoryAxisYTreeMap(DomItem item) : base(item) { }


        public CollectionChartRows Rows
        {
            get { CollectionChartRows c = new CollectionChartRows(GetObject("Rows", true)); c.InitializeList(); return c; }
        }

        public PropertyGridLines GridLines
        {
            get
            {
                try
                {
                    return new PropertyGridLines(GetObject("GridLines", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        public PropertyMaxEntryCount MaxEntryCount
        {
            get
            {
                try
                {
                    return new PropertyMaxEntryCount(GetObject("MaxEntryCount", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }
    }

    /// <summary>
    /// Declares no members beyond PropertyCategoryAxis, and differs from the Y axis only in lacking
    /// Rows.
    /// </summary>
    public class PropertyCategoryAxisX : PropertyCategoryAxis
    {
        internal PropertyCategoryAxisX() { }
        internal PropertyCategoryAxisX(DomItem item) : base(item) { }
    }

    /// <summary>
    /// Radar category axis with its own TickmarkColor and GridLines, because it derives from the
    /// shared base rather than PropertyCategoryAxis.
    /// </summary>
    public class PropertyCategoryAxisXRadar : PropertyCategoryAxisBase
    {
        internal PropertyCategoryAxisXRadar() { }
        internal PropertyCategoryAxisXRadar(DomItem item) : base(item) { }


        public string TickmarkColor
        {
            get { return GetProperty("TickmarkColor", false); }
            set { SetProperty("TickmarkColor", value); }
        }

        public PropertyGridLines GridLines
        {
            get
            {
                try
                {
                    return new PropertyGridLines(GetObject("GridLines", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }
    }


    public class PropertyCategoryAxisFunnel : DomItem
    {
        internal PropertyCategoryAxisFunnel() { }
        internal PropertyCategoryAxisFunnel(DomItem item) : base(item) { }


        /// <summary>
        /// Reads the "CoordinateLabelPie" object but wraps it as PropertyChartLabelCoordinate, not
        /// as the PropertyChartLabelPie used by the pie axis.
        /// </summary>
        public PropertyChartLabelCoordinate CoordinateLabelPie
        {
            get { return new PropertyChartLabelCoordinate(GetObject("CoordinateLabelPie", true)); }
        }

        public PropertyChartLabel Label
        {
            get { return new PropertyChartLabel(GetObject("Label", true)); }
        }

        /// <summary>
        /// Uses the funnel-specific placement wrapper instead of the CoordinateLabelPlacement used
        /// by the other axes.
        /// </summary>
        public CoordinateLabelPlacementFunnel CoordinateLabelPlacement
        {
            get { return new CoordinateLabelPlacementFunnel(GetObject("CoordinateLabelPlacement", true)); }
        }

        public string SourceMode
        {
            get { return GetProperty("SourceMode", true); }
            set { SetProperty("SourceMode", value); }
        }

        public string Filter
        {
            get { return GetProperty("Filter", false); }
            set { try { SetProperty("Filter", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        public string Value
        {
            get { return GetProperty("Value", false); }
            set { try { SetProperty("Value", value); } catch (LL_UnknownProperty_Exception) { } }
        }
    }





    /// <summary>
    /// Indexed view over an item that holds value axes. The new indexer hides DomItem's own indexer
    /// and wraps each element as PropertyValueAxisPie2D.
    /// </summary>
    internal class PropertyValueAxisPie2DArray : DomItem
    {
        internal PropertyValueAxisPie2DArray() { }

        internal PropertyValueAxisPie2DArray(DomItem item) : base(item) { }

        public new PropertyValueAxisPie2D this[int index]
        {
            get
            {
                try
                {
                    // An index equal to or above ItemCount is out of range. With ItemCount 2,
                    // index 2 gives 2 > 1; with ItemCount 0, even index 0 gives 0 > -1. Negative
                    // indexes pass this check and go straight to base[index].
                    if (index > ItemCount - 1)
                    {
                        // In ghost mode, an out-of-range index returns null instead of throwing.
                        if (IsGhostMode)
                            return null;
                        else
                            throw new System.IndexOutOfRangeException();
                    }
                        
                    // An LL_UnknownProperty_Exception raised while reading or wrapping the element
                    // becomes null below. The IndexOutOfRangeException thrown above is not of that
                    // type and escapes the catch.
                    return new PropertyValueAxisPie2D(base[index]);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null; // Violates API design guidelines, but required for GHOST-Mode
                }
            }
        }
    }

    /// <summary>
    /// Has the same shape as the 2D array but no ghost-mode check. An index at or above ItemCount
    /// always throws IndexOutOfRangeException, which the catch does not intercept.
    /// </summary>
    internal class PropertyValueAxisPie3DArray : DomItem
    {
        internal PropertyValueAxisPie3DArray() { }

        internal PropertyValueAxisPie3DArray(DomItem item) : base(item) { }


        public new PropertyValueAxisPie3D this[int index]
        {
            get
            {
                try
                {
                    if (index > ItemCount - 1) throw new System.IndexOutOfRangeException();
                    return new PropertyValueAxisPie3D(base[index]);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null; // Violates API design guidelines, but required for GHOST-Mode
                }
            }
        }
    }

    /// <summary>
    /// Uses the same bounds rule as the 3D array and wraps each element as PropertyValueAxisFunnel.
    /// </summary>
    internal class PropertyValueAxisFunnelArray : DomItem
    {
        internal PropertyValueAxisFunnelArray() { }

        internal PropertyValueAxisFunnelArray(DomItem item) : base(item) { }


        public new PropertyValueAxisFunnel this[int index]
        {
            get
            {
                try
                {
                    if (index > ItemCount - 1) throw new System.IndexOutOfRangeException();
                    return new PropertyValueAxisFunnel(base[index]);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null; // Violates API design guidelines, but required for GHOST-Mode
                }
            }
        }
    }
}
