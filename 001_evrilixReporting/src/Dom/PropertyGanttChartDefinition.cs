/*
 * Exposes a Gantt chart definition as typed members over an underlying DOM item. Scalar settings
 * are read and written as strings through GetProperty and SetProperty under a fixed key. Nested
 * groups such as the chart area, table area, task rows, title row and grid mode are returned as
 * new wrapper objects built from GetObject. The class declares no fields of its own.
 */
using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyGanttChartDefinition: DomItem
	{
		/// <summary>
		/// The constructor is internal, so only code inside this assembly can wrap an existing DOM
		/// item as a Gantt chart definition.
		/// </summary>
		internal PropertyGanttChartDefinition(DomItem item): base(item){}
		
		/// <summary>
		/// Each read builds a new PropertyFillingWithBitmap around the child returned for the
		/// Filling key. There is no setter, so this wrapper never replaces the child itself.
		/// </summary>
		public PropertyFillingWithBitmap Filling{get{ return new PropertyFillingWithBitmap(GetObject("Filling"));}}
		
		public string AssumeDayResolution{get{ return GetProperty("AssumeDayResolution");} set{SetProperty("AssumeDayResolution", value);}}
		public string BarLabel{get{ return GetProperty("BarLabel");} set{SetProperty("BarLabel", value);}}
		public PropertyChartArea ChartArea{get{ return new PropertyChartArea(GetObject("ChartArea"));}}
		public string DistanceTop{get{ return GetProperty("DistanceTop");} set{SetProperty("DistanceTop", value);}}
		public string Duration{get{ return GetProperty("Duration");} set{SetProperty("Duration", value);}}
		public string EndDate{get{ return GetProperty("EndDate");} set{SetProperty("EndDate", value);}}
		public PropertyFontExt Font{get{ return new PropertyFontExt(GetObject("Font"));}}
		public PropertyGridMode GridMode{get{ return new PropertyGridMode(GetObject("GridMode"));}}
		public PropertyHighlightRange HighlightRange{get{ return new PropertyHighlightRange(GetObject("HighlightRange"));}}
		/// <summary>
		/// The DOM key is spelled LinkURL, not LinkUrl like the C# name. Keep the key string as
		/// written if the property is renamed.
		/// </summary>
		public string LinkUrl{get{ return GetProperty("LinkURL");} set{SetProperty("LinkURL", value);}}
		public string MinHeight{get{ return GetProperty("MinHeight");} set{SetProperty("MinHeight", value);}}
		public string PercentageComplete{get{ return GetProperty("PercentageComplete");} set{SetProperty("PercentageComplete", value);}}
		public PropertyGanttShadowPages ShadowPages{get{ return new PropertyGanttShadowPages(GetObject("ShadowPages"));}}
		public string StartDate{get{ return GetProperty("StartDate");} set{SetProperty("StartDate", value);}}
		public string SummaryTaskDescription{get{ return GetProperty("SummaryTaskDescription");} set{SetProperty("SummaryTaskDescription", value);}}
		/// <summary>
		/// SummaryTaskRows and TaskRows share the PropertyTaskRows type but read separate children,
		/// under the keys SummaryTaskRows and TaskRows.
		/// </summary>
		public PropertyTaskRows SummaryTaskRows{get{ return new PropertyTaskRows(GetObject("SummaryTaskRows"));}}
		public PropertyTableArea TableArea{get{ return new PropertyTableArea(GetObject("TableArea"));}}
		public string TaskDescription{get{ return GetProperty("TaskDescription");} set{SetProperty("TaskDescription", value);}}
		public PropertyTaskRows TaskRows{get{ return new PropertyTaskRows(GetObject("TaskRows"));}}
		public PropertyTitleRow TitleRow{get{ return new PropertyTitleRow(GetObject("TitleRow"));}}
		public string WrapGrouped{get{ return GetProperty("WrapGrouped");} set{SetProperty("WrapGrouped", value);}}
		public string SkipTopLevelSingularities{get{ return GetProperty("SkipTopLevelSingularities");} set{SetProperty("SkipTopLevelSingularities", value);}}
	}
}
