using System.Collections;
using System.ComponentModel;
using System.Reflection;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents the base class for funnel charts.
    /// </summary>
    public abstract class PropertyChartEngineFunnelBase : PropertyChartEngineBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        /// <param name="chartType"></param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineFunnelBase(LlChartType chartType) : base(chartType) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineFunnelBase"/> class.
        /// </summary>
        /// <param name="chartType">Type of the chart.</param>
        /// <param name="item">The dom item on which to base the new instance.</param>
        internal PropertyChartEngineFunnelBase(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the color mode of the funnel chart.
        /// </summary>
        public string ColorMode
        {
            get => this.GetProperty("ColorModeFunnel", true);
            set => this.SetProperty("ColorModeFunnel", value);
        }

        /// <summary>
        /// Gets or sets whether separator lines are shown (true) or not (false).
        /// </summary>
        public string ShowSeparatorLines
        {
            get => this.GetProperty("ShowSeparatorLines", true);
            set => this.SetProperty("ShowSeparatorLines", value);
        }

        /// <summary>
        /// Gets or sets a radius (relative to the funnel size) which determines at which point the transition from the conical part is made and the parallel part begins. value in percent.
        /// </summary>
        public string RelativeRadiusOfStart
        {
            get => this.GetProperty("RelativeRadiusOfStart", true);
            set => this.SetProperty("RelativeRadiusOfStart", value);
        }

        /// <summary>
        /// Gets the relative radius of the parallel part.
        /// </summary>
        public PropertyRelativeRadiusOfParallelPart RelativeRadiusOfParallelPart
        {
            get => this.IsGhostMode ? this.GetObject("RelativeRadiusOfParallelPart", true) as PropertyRelativeRadiusOfParallelPart : new PropertyRelativeRadiusOfParallelPart(this.GetObject("RelativeRadiusOfParallelPart", true));
            internal set => this.ReplaceObject("RelativeRadiusOfParallelPart", value);
        }

        /// <summary>
        /// Gets the Y axis.
        /// </summary>
        /// <value>
        /// The Y axis.
        /// </value>
        public PropertyValueAxisFunnel YAxis
        {
            get => this.IsGhostMode ? this.GetObject("YAxes", true) as PropertyValueAxisFunnel : new PropertyValueAxisFunnelArray(this.GetObject("YAxes", true))[0];
            internal set => this.ReplaceObject("YAxes", value);
        }

        /// <summary>
        /// Gets or sets the X axis.
        /// </summary>
        /// <value>
        /// The X axis.
        /// </value>
        public PropertyCategoryAxisFunnel XAxis
        {
            get => this.IsGhostMode ? this.GetObject("XAxis", true) as PropertyCategoryAxisFunnel : new PropertyCategoryAxisFunnel(this.GetObject("XAxis", true));
            internal set => this.ReplaceObject("XAxis", value);
        }
        #endregion

        #region Methods

        /// <summary>
        /// [For internal use only.]
        /// </summary>
        /// <param name="method"></param>
        /// <param name="prefix"></param>
        /// <param name="objectNames"></param>
        internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, Hashtable objectNames)
        {
            string objName = ListLabelCodeDomHelper.GetObjectName(this.GetType().ToString(), ref objectNames, true);

            System.CodeDom.CodeVariableDeclarationStatement declTop = new System.CodeDom.CodeVariableDeclarationStatement(this.GetType(), objName,
                new System.CodeDom.CodeCastExpression(this.GetType().ToString(),
                                                       new System.CodeDom.CodeSnippetExpression(prefix)
                                                       )
                                                       );

            method.Statements.Add(declTop);


            try
            {
                PropertyInfo prinf = this.GetType().GetProperty("YAxis");
                object p = prinf.GetValue(this, null);
                if (typeof(DomItem).IsAssignableFrom(p.GetType()))
                {
                    DomItem item = p as DomItem;
                    if (item != null)
                        item.GenerateCode(method, objName + "." + prinf.Name, objectNames);
                }
            }
            catch (ListLabelException)
            { //if the collection is missing, this is fine for a chart
            }

            base.GenerateCode(method, objName, objectNames);

        }
        #endregion
    }
}
