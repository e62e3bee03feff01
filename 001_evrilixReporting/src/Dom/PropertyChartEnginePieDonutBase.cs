using System;
using System.Collections;
using System.Reflection;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents the base class for 2D and 3D pie and donut charts.
    /// </summary>
    public abstract class PropertyChartEnginePieDonutBase : PropertyChartEngineBase
    {
        #region Constructors

        internal PropertyChartEnginePieDonutBase(LlChartType chartType) : base(chartType) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEnginePieDonutBase"/> class.
        /// </summary>
        /// <param name="chartType">Type of the chart.</param>
        /// <param name="item">The dom item on which to base the new instance.</param>
        internal PropertyChartEnginePieDonutBase(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the color mode of the chart pie.
        /// </summary>
        public string ColorMode
        {
            get => this.GetProperty("ColorModePie", true);
            set => this.SetProperty("ColorModePie", value);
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
        /// Gets or sets the degree of the rotation Degrees =  <see cref="ZRotation"/> value applied to the chart in z-direction.
        /// </summary>
        public string ZRotation
        {
            get => this.GetProperty("ZRotation", true);
            set => this.SetProperty("ZRotation", value);
        }

        /// <summary>
        /// The coverage of the pie charts. <see cref="PieCoverage"/> defines the percentage used to build the pie chart, e.g. to change it to a donut 50%. Angles given in degree and will be transformed into percentage as you type .
        /// </summary>
        public string PieCoverage
        {
            get => this.GetProperty("PieCoverage", true);
            set => this.SetProperty("PieCoverage", value);
        }

        /// <summary>
        ///  <see cref="PieRotateClockwise"/> defines in which direction the pie values are rendered.
        /// </summary>
        public string PieRotateClockwise
        {
            get => this.GetProperty("PieRotateClockwise", true);
            set => this.SetProperty("PieRotateClockwise", value);
        }

        /// <summary>
        /// Gets or sets the label of the category axis.
        /// </summary>
        public PropertyCategoryAxisPie XAxis
        {
            get => this.IsGhostMode ? this.GetObject("XAxis", true) as PropertyCategoryAxisPie : new PropertyCategoryAxisPie(this.GetObject("XAxis", true));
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

            System.CodeDom.CodeCastExpression castToType = new System.CodeDom.CodeCastExpression(this.GetType().ToString(),
                                                       new System.CodeDom.CodeSnippetExpression(prefix));
            System.CodeDom.CodeVariableDeclarationStatement declTop = new System.CodeDom.CodeVariableDeclarationStatement(this.GetType(), objName, castToType);

            method.Statements.Add(declTop);

            try
            {
                PropertyInfo yAxisInfo = this.GetType().GetProperty("YAxis");
                object yAxisValue = yAxisInfo.GetValue(this, null);
                if (typeof(DomItem).IsAssignableFrom(yAxisValue.GetType()))
                {
                    DomItem yAxisItem = yAxisValue as DomItem;
                    if (yAxisItem != null)
                        yAxisItem.GenerateCode(method, objName + "." + yAxisInfo.Name, objectNames);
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
