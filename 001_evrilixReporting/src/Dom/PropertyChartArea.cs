using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyChartArea: DomItem
	{
		internal PropertyChartArea(DomItem item): base(item){}
		public string EndDate{get{ return GetProperty("EndDate");} set{SetProperty("EndDate", value);}}
		public PropertyInnerInterval InnerInterval{get{ return new PropertyInnerInterval(GetObject("InnerInterval"));}}
		public string StartDate{get{ return GetProperty("StartDate");} set{SetProperty("StartDate", value);}}
		public string Width{get{ return GetProperty("Width");} set{SetProperty("Width", value);}}
	}
}
