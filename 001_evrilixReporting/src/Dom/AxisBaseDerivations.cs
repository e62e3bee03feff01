namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Wrapper for XML element AxisBase.
    /// </summary>
    public class PropertyValueAxis : PropertyValueAxisBase
    {
        internal PropertyValueAxis()
        {
        }

        internal PropertyValueAxis(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element SignalRanges of type PropertySignalRanges.
        /// </summary>
        public PropertySignalRanges<SignalItemChart> SignalRanges
        {
            get
            {
                try { return new PropertySignalRanges<SignalItemChart>(this.GetObject("SignalRanges", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element Max.
        /// </summary>
        public PropertyRange Max
        {
            get { return new PropertyRange(this.GetObject("Max", true)); }
        }

        /// <summary>
        /// Wrapper for XML element Min.
        /// </summary>
        public PropertyRange Min
        {
            get { return new PropertyRange(this.GetObject("Min", true)); }
        }

        /// <summary>
        /// Wrapper for XML element AxisScale.
        /// </summary>
        public string AxisScale
        {
            get
            { return this.GetProperty("AxisScale", true); }
            set
            { this.SetProperty("AxisScale", value); }
        }

        /// <summary>
        /// Wrapper for XML element AggregateType.
        /// </summary>
        public string AggregateType
        {
            get { return this.GetProperty("AggregateType", false); }
            set { try { this.SetProperty("AggregateType", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element Visual.
        /// </summary>
        public PropertyVisual Visual
        {
            get
            {
                try { return new PropertyVisual(this.GetObject("Visual", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element Width.
        /// </summary>
        public string Width
        {
            get { return this.GetProperty("Width", false); }
            set { try { this.SetProperty("Width", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element VisualSym.
        /// </summary>
        public string VisualSym
        {
            get { return this.GetProperty("VisualSym", false); }
            set { try { this.SetProperty("VisualSym", value); } catch (LL_UnknownProperty_Exception) { } }
        }
    }

    /// <summary>
    /// Wrapper for XML element BubbleDesign.
    /// </summary>
    public class PropertyBubbleDesign : DomItem
    {
        internal PropertyBubbleDesign(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element DesignMode.
        /// </summary>
        public string DesignMode
        {
            get
            { return this.GetProperty("DesignMode", true); }
            set
            { this.SetProperty("DesignMode", value); }
        }

        /// <summary>
        /// Wrapper for XML element FileInfo.
        /// </summary>
        public PropertyDrawingFileInfo FileInfo
        {
            get { return new PropertyDrawingFileInfo(this.GetObject("FileInfo", true)); }
        }

        /// <summary>
        /// Wrapper for XML element SizeFactor.
        /// </summary>
        public string SizeFactor
        {
            get
            { return this.GetProperty("SizeFactor", true); }
            set
            { this.SetProperty("SizeFactor", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element AxisBase.
    /// </summary>
    public class PropertyValueAxisBubbleChartSorted : PropertyValueAxisBase
    {
        internal PropertyValueAxisBubbleChartSorted()
        {
        }

        internal PropertyValueAxisBubbleChartSorted(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element BubbleDesign.
        /// </summary>
        public PropertyBubbleDesign BubbleDesign
        {
            get { return new PropertyBubbleDesign(this.GetObject("BubbleDesign", true)); }
        }

        /// <summary>
        /// Wrapper for XML element BubbleSize.
        /// </summary>
        public string BubbleSize
        {
            get
            { return this.GetProperty("BubbleSize", true); }
            set
            { this.SetProperty("BubbleSize", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element Axis.
    /// </summary>
    public class PropertyValueAxisBubbleChartScattered : PropertyValueAxis
    {
        internal PropertyValueAxisBubbleChartScattered(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element BubbleDesign.
        /// </summary>
        public PropertyBubbleDesign BubbleDesign
        {
            get { return new PropertyBubbleDesign(this.GetObject("BubbleDesign", true)); }
        }

        /// <summary>
        /// Wrapper for XML element BubbleSize.
        /// </summary>
        public string BubbleSize
        {
            get
            { return this.GetProperty("BubbleSize", true); }
            set
            { this.SetProperty("BubbleSize", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element Axis.
    /// </summary>
    public class PropertyValueAxisPie2D : DomItem
    {
        internal PropertyValueAxisPie2D()
        {
        }

        internal PropertyValueAxisPie2D(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element CoordinateLabelOnObject.
        /// </summary>
        public PropertyChartLabelCoordinateOnObjectPie CoordinateLabelOnObject
        {
            get { return new PropertyChartLabelCoordinateOnObjectPie(this.GetObject("CoordinateLabelOnObject", true)); }
        }

        /// <summary>
        /// Wrapper for XML element ExplosionPercentage.
        /// </summary>
        public string ExplosionPercentage
        {
            get
            { return this.GetProperty("ExplosionPercentage", true); }
            set
            { this.SetProperty("ExplosionPercentage", value); }
        }

        /// <summary>
        /// Wrapper for XML element Value.
        /// </summary>
        public string Value
        {
            get
            { return this.GetProperty("Value", true); }
            set
            { this.SetProperty("Value", value); }
        }

        /// <summary>
        /// Wrapper for XML element AggregateType.
        /// </summary>
        public string AggregateType
        {
            get { return this.GetProperty("AggregateType", false); }
            set { try { this.SetProperty("AggregateType", value); } catch (LL_UnknownProperty_Exception) { throw; } }
        }
    }

    /// <summary>
    /// Wrapper for XML element Axis.
    /// </summary>
    public class PropertyValueAxisPie3D : PropertyValueAxisPie2D
    {
        internal PropertyValueAxisPie3D()
        {
        }

        internal PropertyValueAxisPie3D(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Width.
        /// </summary>
        public string Width
        {
            get
            { return this.GetProperty("Width", true); }
            set
            { this.SetProperty("Width", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element Axis.
    /// </summary>
    public class PropertyValueAxisFunnel : DomItem
    {
        internal PropertyValueAxisFunnel()
        {
        }

        internal PropertyValueAxisFunnel(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element CoordinateLabelOnObject.
        /// </summary>
        public PropertyChartLabelCoordinateOnObjectPie CoordinateLabelOnObject
        {
            get { return new PropertyChartLabelCoordinateOnObjectPie(this.GetObject("CoordinateLabelOnObject", true)); }
        }

        /// <summary>
        /// Wrapper for XML element ExplosionPercentage.
        /// </summary>
        public string ExplosionPercentage
        {
            get
            { return this.GetProperty("ExplosionPercentage", true); }
            set
            { this.SetProperty("ExplosionPercentage", value); }
        }

        /// <summary>
        /// Wrapper for XML element Value.
        /// </summary>
        public string Value
        {
            get
            { return this.GetProperty("Value", true); }
            set
            { this.SetProperty("Value", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element AxisBase.
    /// </summary>
    public class PropertyValueAxisTreeMap : PropertyValueAxisBaseMinimal
    {
        internal PropertyValueAxisTreeMap()
        {
        }

        internal PropertyValueAxisTreeMap(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element CoordinateLabelOnObject.
        /// </summary>
        public PropertyChartLabelCoordinateOnObject CoordinateLabelOnObject
        {
            get { return new PropertyChartLabelCoordinateOnObject(this.GetObject("CoordinateLabelOnObject", true)); }
        }

        /// <summary>
        /// Wrapper for XML element FixedColorGroup.
        /// </summary>
        public string FixedColorGroup
        {
            get { return this.GetProperty("FixedColorGroup", false); }
            set { try { this.SetProperty("FixedColorGroup", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element GridLines.
        /// </summary>
        public PropertyGridLines GridLines
        {
            get
            {
                try { return new PropertyGridLines(this.GetObject("GridLines", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element Visual.
        /// </summary>
        public PropertyVisual Visual
        {
            get
            {
                try { return new PropertyVisual(this.GetObject("Visual", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element DrillDownLinks.
        /// </summary>
        public CollectionDrillDownLinks DrillDownLinks
        {
            get
            {
                try
                {
                    CollectionDrillDownLinks ret = new CollectionDrillDownLinks(this.GetObject("DrillDownLinks", true)); ret.InitializeList();
                    return ret;
                }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }
    }

    /// <summary>
    /// Wrapper class for XML element ArrayTreeMap.
    /// </summary>
    public class PropertyValueAxisArrayTreeMap : DomItem
    {
        internal PropertyValueAxisArrayTreeMap()
        {
        }

        internal PropertyValueAxisArrayTreeMap(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Provides access to the list element with the given index.
        /// </summary>
        /// <returns>Array element</returns>
        public PropertyValueAxisTreeMap this[int index]
        {
            get { try { if (index > ItemCount - 1) throw new System.IndexOutOfRangeException(); return new PropertyValueAxisTreeMap(base[index]); } catch (LL_UnknownProperty_Exception) { return null; } }
        }
    }

    /// <summary>
    /// Wrapper for XML element Axis.
    /// </summary>
    public class PropertyCategoryAxisXTreeMap : PropertyCategoryAxisBase
    {
        internal PropertyCategoryAxisXTreeMap()
        {
        }

        internal PropertyCategoryAxisXTreeMap(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element RoundLimits.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public string RoundLimits
        {
            get { return this.GetProperty("RoundLimits", false); }
            set { try { this.SetProperty("RoundLimits", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element FixedColorGroup.
        /// </summary>
        public string FixedColorGroup
        {
            get { return this.GetProperty("FixedColorGroup", false); }
            set { try { this.SetProperty("FixedColorGroup", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element MaxEntryCount.
        /// </summary>
        public PropertyMaxEntryCount MaxEntryCount
        {
            get
            {
                try { return new PropertyMaxEntryCount(this.GetObject("MaxEntryCount", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element GridLines.
        /// </summary>
        public PropertyGridLines GridLines
        {
            get { return new PropertyGridLines(this.GetObject("GridLines", false)); }
        }
    }
}
