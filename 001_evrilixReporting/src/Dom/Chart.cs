using System;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Wrapper for XML element ChartLabelCoordinate.
    /// </summary>
    public class PropertyChartLabelCoordinateOthers : DomItem, IDomItemWithOutputFormatter
    {
        internal PropertyChartLabelCoordinateOthers(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Font.
        /// </summary>
        public PropertyFontExt Font
        {
            get { return new PropertyFontExt(this.GetObject("Font", true)); }
        }

        /// <summary>
        /// Wrapper for XML element OutputFormatter of type PropertyOutputFormatterBase.
        /// </summary>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true))); }
            internal set { this.ReplaceObject("OutputFormatter", value); }
        }

        /// <summary>
        /// Wrapper for XML element Contents.
        /// </summary>
        public virtual string Contents
        {
            get
            { return this.GetProperty("Contents", true); }
            set
            { this.SetProperty("Contents", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element ChartLabel.
    /// </summary>
    public class PropertyChartLabel : DomItem, IDomItemWithOutputFormatter
    {
        internal PropertyChartLabel(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Font.
        /// </summary>
        public PropertyFontExt Font
        {
            get { return new PropertyFontExt(this.GetObject("Font", true)); }
        }

        /// <summary>
        /// Wrapper for XML element OutputFormatter of type PropertyOutputFormatterBase.
        /// </summary>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true))); }
            internal set { this.ReplaceObject("OutputFormatter", value); }
        }

        /// <summary>
        /// Wrapper for XML element Contents.
        /// </summary>
        public virtual string Contents
        {
            get
            { return this.GetProperty("Contents", true); }
            set
            { this.SetProperty("Contents", value); }
        }

        /// <summary>
        /// Wrapper for XML element Rotation.
        /// </summary>
        public string Rotation
        {
            get
            { return this.GetProperty("Rotation", true); }
            set
            { this.SetProperty("Rotation", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element ChartLabelPie.
    /// </summary>
    public class PropertyChartLabelPie : DomItem, IDomItemWithOutputFormatter
    {
        internal PropertyChartLabelPie(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Font.
        /// </summary>
        public PropertyFontExt Font
        {
            get { return new PropertyFontExt(this.GetObject("Font", true)); }
        }

        /// <summary>
        /// Wrapper for XML element OutputFormatter of type PropertyOutputFormatterBase.
        /// </summary>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true))); }
            internal set { this.ReplaceObject("OutputFormatter", value); }
        }

        /// <summary>
        /// Wrapper for XML element Contents.
        /// </summary>
        public virtual string Contents
        {
            get
            { return this.GetProperty("Contents", true); }
            set
            { this.SetProperty("Contents", value); }
        }

        /// <summary>
        /// Wrapper for XML element FixedFontSize.
        /// </summary>
        public string FixedFontSize
        {
            get
            { return this.GetProperty("FixedFontSize", true); }
            set
            { this.SetProperty("FixedFontSize", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element ChartLabelCoordinateOnObject.
    /// </summary>
    public class PropertyChartLabelCoordinateOnObject : DomItem, IDomItemWithOutputFormatter
    {
        internal PropertyChartLabelCoordinateOnObject()
        {
        }

        internal PropertyChartLabelCoordinateOnObject(DomItem item) : base(item)
        {
        }

        internal override string GetLlPropertyNameFromPropertyName(string propertyName)
        {
            switch (propertyName)
            {
                case "Contents":
                    return "Formula";
                default:
                    return base.GetLlPropertyNameFromPropertyName(propertyName);
            }
        }

        /// <summary>
        /// Wrapper for XML element Filling.
        /// </summary>
        public PropertyFillingExt Filling
        {
            get { return new PropertyFillingExt(this.GetObject("Filling", true)); }
        }

        /// <summary>
        /// Wrapper for XML element Font.
        /// </summary>
        public PropertyFontExt Font
        {
            get { return new PropertyFontExt(this.GetObject("Font", true)); }
        }

        /// <summary>
        /// Wrapper for XML element OutputFormatter of type PropertyOutputFormatterBase.
        /// </summary>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true))); }
            internal set { this.ReplaceObject("OutputFormatter", value); }
        }

        /// <summary>
        /// Wrapper for XML element Placement.
        /// </summary>
        public string Placement
        {
            get { return this.GetProperty("Placement", false); }
            set { try { this.SetProperty("Placement", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element Contents.
        /// </summary>
        public string Contents
        {
            get
            { return this.GetProperty("Formula", true); }
            set
            { this.SetProperty("Formula", value); }
        }

        /// <summary>
        /// Wrapper for XML element Rotation.
        /// </summary>
        public string Rotation
        {
            get { return this.GetProperty("Rotation", false); }
            set { try { this.SetProperty("Rotation", value); } catch (LL_UnknownProperty_Exception) { } }
        }
    }

    /// <summary>
    /// Wrapper for XML element CoordinateLabelPlacement.
    /// </summary>
    public abstract class CoordinateLabelPlacementBase : DomItem
    {
        internal CoordinateLabelPlacementBase(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Placement.
        /// </summary>
        public string Placement
        {
            get
            { return this.GetProperty("Placement", true); }
            set
            { this.SetProperty("Placement", value); }
        }

        /// <summary>
        /// Wrapper for XML element Equidistant.
        /// </summary>
        public string Equidistant
        {
            get
            { return this.GetProperty("Equidistant", true); }
            set
            { this.SetProperty("Equidistant", value); }
        }

        /// <summary>
        /// Wrapper for XML element Frame.
        /// </summary>
        public PropertyFrame Frame
        {
            get { return new PropertyFrame(this.GetObject("Frame", true)); }
        }
    }

    /// <summary>
    /// Wrapper for XML element CoordinateLabelPlacement.
    /// </summary>
    public class CoordinateLabelPlacementFunnel : CoordinateLabelPlacementBase
    {
        internal CoordinateLabelPlacementFunnel(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element RelativePartOfAtAxisText.
        /// </summary>
        public string RelativePartOfAtAxisText
        {
            get
            { return this.GetProperty("RelativePartOfAtAxisText", true); }
            set
            { this.SetProperty("RelativePartOfAtAxisText", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element CoordinateLabelPlacement.
    /// </summary>
    public class CoordinateLabelPlacement : CoordinateLabelPlacementBase
    {
        internal CoordinateLabelPlacement(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element RelativePartOfLegendText.
        /// </summary>
        public string RelativePartOfLegendText
        {
            get
            { return this.GetProperty("RelativePartOfLegendText", true); }
            set
            { this.SetProperty("RelativePartOfLegendText", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element ChartLabelCoordinateOnObject.
    /// </summary>
    public class PropertyChartLabelCoordinateOnObjectPie : DomItem, IDomItemWithOutputFormatter
    {
        internal PropertyChartLabelCoordinateOnObjectPie()
        {
        }

        internal PropertyChartLabelCoordinateOnObjectPie(DomItem item) : base(item)
        {
        }

        internal override string GetLlPropertyNameFromPropertyName(string propertyName)
        {
            switch (propertyName)
            {
                case "Contents":
                    return "Formula";
                default:
                    return base.GetLlPropertyNameFromPropertyName(propertyName);
            }
        }

        /// <summary>
        /// Wrapper for XML element Filling.
        /// </summary>
        public PropertyFillingExt Filling
        {
            get { return new PropertyFillingExt(this.GetObject("Filling", true)); }
        }

        /// <summary>
        /// Wrapper for XML element Font.
        /// </summary>
        public PropertyFontExt Font
        {
            get { return new PropertyFontExt(this.GetObject("Font", true)); }
        }

        /// <summary>
        /// Wrapper for XML element OutputFormatter of type PropertyOutputFormatterBase.
        /// </summary>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true))); }
            internal set { this.ReplaceObject("OutputFormatter", value); }
        }

        /// <summary>
        /// Wrapper for XML element Placement.
        /// </summary>
        public string Placement
        {
            get
            { return this.GetProperty("Placement", true); }
            set
            { this.SetProperty("Placement", value); }
        }

        /// <summary>
        /// Wrapper for XML element Contents.
        /// </summary>
        public string Contents
        {
            get
            { return this.GetProperty("Formula", true); }
            set
            { this.SetProperty("Formula", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element ChartLabelCoordinate.
    /// </summary>
    public class PropertyChartLabelCoordinate : DomItem, IDomItemWithOutputFormatter
    {
        internal PropertyChartLabelCoordinate(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Font.
        /// </summary>
        public PropertyFontExt Font
        {
            get { return new PropertyFontExt(this.GetObject("Font", true)); }
        }

        /// <summary>
        /// Wrapper for XML element OutputFormatter of type PropertyOutputFormatterBase.
        /// </summary>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true))); }
            internal set { this.ReplaceObject("OutputFormatter", value); }
        }

        /// <summary>
        /// Wrapper for XML element Contents.
        /// </summary>
        public string Contents
        {
            get { return this.GetProperty("Contents", false); }
            set { try { this.SetProperty("Contents", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element Rotation.
        /// </summary>
        public string Rotation
        {
            get
            { return this.GetProperty("Rotation", false); }
            set
            { this.SetProperty("Rotation", value); }
        }

        /// <summary>
        /// Wrapper for XML element FixedFontSize.
        /// </summary>
        public string FixedFontSize
        {
            get
            { return this.GetProperty("FixedFontSize", true); }
            set
            { this.SetProperty("FixedFontSize", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element Range.
    /// </summary>
    public class PropertyRange : DomItem
    {
        internal PropertyRange(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Automatic.
        /// </summary>
        public string Automatic
        {
            get { return this.GetProperty("Automatic", false); }
            set { try { this.SetProperty("Automatic", value); } catch (LL_UnknownProperty_Exception) { } }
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
    /// Wrapper for XML element Tickmarks.
    /// </summary>
    public class PropertyTickmarks : DomItem
    {
        internal PropertyTickmarks(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Automatic.
        /// </summary>
        public string Automatic
        {
            get
            {
                try { return this.GetProperty("Automatic", true); }
                catch (LL_Unknown_Exception) { return string.Empty; }
            }
            set
            { this.SetProperty("Automatic", value); }
        }

        /// <summary>
        /// Wrapper for XML element Distance.
        /// </summary>
        public string Distance
        {
            get
            { return this.GetProperty("Distance", true); }
            set
            { this.SetProperty("Distance", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element GridLines.
    /// </summary>
    public class PropertyGridLines : DomItem
    {
        internal PropertyGridLines(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Visible.
        /// </summary>
        public string Visible
        {
            get
            { return this.GetProperty("Visible", true); }
            set
            { this.SetProperty("Visible", value); }
        }

        /// <summary>
        /// Wrapper for XML element Color.
        /// </summary>
        public string Color
        {
            get
            { return this.GetProperty("Color", true); }
            set
            { this.SetProperty("Color", value); }
        }

        /// <summary>
        /// Wrapper for XML element LineType.
        /// </summary>
        public string LineType
        {
            get { return this.GetProperty("LineType", false); }
            set { try { this.SetProperty("LineType", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element Width.
        /// </summary>
        public string Width
        {
            get { return this.GetProperty("Width", false); }
            set { try { this.SetProperty("Width", value); } catch (LL_UnknownProperty_Exception) { } }
        }
    }

    /// <summary>
    /// Wrapper for XML element Gradient.
    /// </summary>
    public class PropertyGradient : DomItem
    {
        internal PropertyGradient()
        {
        }

        internal PropertyGradient(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Intensity.
        /// </summary>
        public string Intensity
        {
            get
            { return this.GetProperty("Intensity", true); }
            set
            { this.SetProperty("Intensity", value); }
        }

        /// <summary>
        /// Wrapper for XML element ElevatedBorder.
        /// </summary>
        public string ElevatedBorder
        {
            get
            { return this.GetProperty("ElevatedBorder", true); }
            set
            { this.SetProperty("ElevatedBorder", value); }
        }
    }

    /// <summary>
    /// Wrapper for XML element ChartSecondaryValueAxis.
    /// </summary>
    public class PropertyChartSecondaryValueAxis : DomItem
    {
        internal PropertyChartSecondaryValueAxis()
        {
        }

        internal PropertyChartSecondaryValueAxis(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Enabled.
        /// </summary>
        public string Enabled
        {
            get
            { return this.GetProperty("Enabled", true); }
            set
            { this.SetProperty("Enabled", value); }
        }

        /// <summary>
        /// Wrapper for XML element Assignment.
        /// </summary>
        public string Assignment
        {
            get
            { return this.GetProperty("Assignment", true); }
            set
            { this.SetProperty("Assignment", value); }
        }
    }
}
