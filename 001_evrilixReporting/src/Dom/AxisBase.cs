namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Wrapper for XML element AxisBaseMinimal.
    /// </summary>
    public class PropertyValueAxisBaseMinimal : DomItem
    {
        internal PropertyValueAxisBaseMinimal()
        {
        }

        internal PropertyValueAxisBaseMinimal(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Value.
        /// </summary>
        public string Value
        {
            get { return this.GetProperty("Value", false); }
            set { try { this.SetProperty("Value", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element SourceMode.
        /// </summary>
        public string SourceMode
        {
            get
            { return this.GetProperty("SourceMode", true); }
            set
            { this.SetProperty("SourceMode", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element AxisBase.
    /// </summary>
    public class PropertyValueAxisBase : PropertyValueAxisBaseMinimal
    {
        internal PropertyValueAxisBase()
        {
        }

        internal PropertyValueAxisBase(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element CoordinateLabel.
        /// </summary>
        public PropertyChartLabelCoordinate CoordinateLabel
        {
            get { return new PropertyChartLabelCoordinate(this.GetObject("CoordinateLabel", true)); }
        }

        /// <summary>
        /// Wrapper for XML element Label.
        /// </summary>
        public virtual PropertyChartLabel Label
        {
            get
            {
                try { return new PropertyChartLabel(this.GetObject("Label", true)); }
                catch (LL_UnknownProperty_Exception) { throw; }
            }
        }

        /// <summary>
        /// Wrapper for XML element CoordinateLabelOnObject.
        /// </summary>
        public PropertyChartLabelCoordinateOnObject CoordinateLabelOnObject
        {
            get
            {
                try { return new PropertyChartLabelCoordinateOnObject(this.GetObject("CoordinateLabelOnObject", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element CoordinateLabelPlacement.
        /// </summary>
        public CoordinateLabelPlacement CoordinateLabelPlacement
        {
            get { return new CoordinateLabelPlacement(this.GetObject("CoordinateLabelPlacement", true)); }
        }

        /// <summary>
        /// Wrapper for XML element GridLines.
        /// </summary>
        public PropertyGridLines GridLines
        {
            get { return new PropertyGridLines(this.GetObject("GridLines", true)); }
        }

        /// <summary>
        /// Wrapper for XML element TickmarkColor.
        /// </summary>
        public string TickmarkColor
        {
            get
            { return this.GetProperty("TickmarkColor", true); }
            set
            { this.SetProperty("TickmarkColor", value); }
        }

        /// <summary>
        /// Wrapper for XML element Tickmarks.
        /// </summary>
        public PropertyTickmarks Tickmarks
        {
            get { return new PropertyTickmarks(this.GetObject("Tickmarks", true)); }
        }

        /// <summary>
        /// Wrapper for XML element IntermediateTickCount.
        /// </summary>
        public string IntermediateTickCount
        {
            get { return this.GetProperty("IntermediateTickCount", false); }
            set { try { this.SetProperty("IntermediateTickCount", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element FilterZeroes.
        /// </summary>
        public string FilterZeroes
        {
            get { return this.GetProperty("FilterZeroes", false); }
            set { try { this.SetProperty("FilterZeroes", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element NullValueHandling.
        /// </summary>
        public string NullValueHandling
        {
            get { return this.GetProperty("NullValueHandling", false); }
            set { try { this.SetProperty("NullValueHandling", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element ZebraPattern.
        /// </summary>
        public PropertyFillingExt ZebraPattern
        {
            get { return new PropertyFillingExt(this.GetObject("ZebraPattern", true)); }
        }
    }
}
