using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyHighlightRange: DomItem
	{
		internal PropertyHighlightRange(DomItem item): base(item){}
		public string Color{get{ return GetProperty("Color");} set{SetProperty("Color", value);}}
		public string EndDate{get{ return GetProperty("EndDate");} set{SetProperty("EndDate", value);}}
		public string StartDate{get{ return GetProperty("StartDate");} set{SetProperty("StartDate", value);}}
	}
}
