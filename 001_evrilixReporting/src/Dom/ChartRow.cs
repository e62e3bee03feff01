using System;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents an item of type 'ChartRow'.
    /// </summary>
    public class ChartRow : DomItem
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal ChartRow() { }

        /// <summary>
        /// [For internal use only]
        /// </summary>
        /// <param name="item"></param>
        internal ChartRow(DomItem item) : base(item) { }

        /// <summary>
        /// Initializes the specified row collection.
        /// </summary>
        /// <param name="rowCollection">The row collection.</param>
        /// <param name="index">The index.</param>
        protected void Initialize(CollectionChartRows rowCollection, int index)
        {
            DomItem domItem = rowCollection.NewItem(index, "");
            this.domHandle = domItem.Handle;
            this.SetParentComponent(domItem.Parent);
            rowCollection.Insert(index, this);
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ChartRow"/> class.
        /// </summary>
        /// <param name="rowCollection">The row collection.</param>
        public ChartRow(CollectionChartRows rowCollection) : base(rowCollection.DomItem, IntPtr.Zero)
        {
            this.Initialize(rowCollection, rowCollection.Count);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ChartRow"/> class.
        /// </summary>
        /// <param name="rowCollection">The row collection.</param>
        /// <param name="index">The index.</param>
        public ChartRow(CollectionChartRows rowCollection, int index) : base(rowCollection.DomItem, IntPtr.Zero)
        {
            this.Initialize(rowCollection, index);
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the color of the shape.
        /// </summary>
        /// <value>
        /// The color of the shape.
        /// </value>
        public string Color
        {
            get => this.GetProperty("Color", true);
            set => this.SetProperty("Color", value);
        }

        /// <summary>
        /// Gets or sets the coordinate label .
        /// </summary>
        /// <value>
        /// The coordinate label.
        /// </value>
        public string CoordinateLabel
        {
            get => this.GetProperty("CoordinateLabel", true);
            set => this.SetProperty("CoordinateLabel", value);
        }

        /// <summary>
        /// Gets a <see cref="PropertyChartLabelCoordinateOnObject"/> item that defines coordinate label appearance.
        /// </summary>
        public PropertyChartLabelCoordinateOnObject CoordinateLabelOnObject => new PropertyChartLabelCoordinateOnObject(this.GetObject("CoordinateLabelOnObject", true));

        /// <summary>
        /// Gets or sets the name of the row.
        /// </summary>
        /// <value>
        /// The name of the row.
        /// </value>
        public string Name
        {
            get => this.GetProperty("Name", true);
            set => this.SetProperty("Name", value);
        }



        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        /// <value>
        /// The value.
        /// </value>
        public string Value
        {
            get => this.GetProperty("Value", true);
            set => this.SetProperty("Value", value);
        }

        /// <summary>
        /// Gets the visual.
        /// </summary>
        /// <value>
        /// The visual.
        /// </value>
        public PropertyVisual Visual
        {
            get
            {
                try
                {

                    return new PropertyVisual(this.GetObject("Visual", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Gets or sets the visual symbol.
        /// </summary>
        /// <value>
        /// The visual symbol.
        /// </value>
        public string VisualSymbol
        {
            get
            {
                try
                {

                    return this.GetProperty("VisualSymbol", true);
                }
                catch (LL_InvalidOperation_Exception)
                {
                    return string.Empty;
                }
                catch (LL_UnknownProperty_Exception)
                {

                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    this.SetProperty("VisualSymbol", value);
                }
                catch (LL_InvalidOperation_Exception)
                {

                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        /// <summary>
        /// Gets or sets the width.
        /// </summary>
        /// <value>
        /// The width.
        /// </value>
        public string Width
        {
            get => this.GetProperty("Width", true);
            set => this.SetProperty("Width", value);
        }

        /// <summary>
        /// Value of the element is the name of a <see cref="PropertyValueAxis"/> item that is used to scale the visual. If this attribute is not existent, script uses the scaling according to the <see cref="PropertyChartEngineBase"/> object assigned to the between <see cref="PropertyCategoryAxisX"/> and <see cref="PropertyCategoryAxisY"/> object. You need to set this attribute to automatically generate secondary value axis on the Scene object.
        /// </summary>
        public string ValueAxisAssignment
        {
            get
            {
                try
                {
                    return this.GetProperty("ValueAxisAssignment", true);
                }
                catch (LL_UnknownProperty_Exception)
                {

                    return null;
                }
            }
            set => this.SetProperty("ValueAxisAssignment", value);
        }

        /// <summary>
        /// Gets a <see cref="PropertyPostProcessing"/> object.
        /// </summary>
        public PropertyPostProcessing PostProcessing => new PropertyPostProcessing(this.GetObject("PostProcessing", true));
        #endregion
    }
}
