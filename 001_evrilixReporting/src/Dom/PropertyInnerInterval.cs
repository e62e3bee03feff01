using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyInnerInterval: DomItem
	{
		internal PropertyInnerInterval(DomItem item): base(item){}
		public string Contents{get{ return GetProperty("Contents");} set{SetProperty("Contents", value);}}
		public string Format{get{ return GetProperty("Format");} set{SetProperty("Format", value);}}
		public string MarkedDays{get{ return GetProperty("MarkedDays");} set{SetProperty("MarkedDays", value);}}
		public PropertyOuterInterval OuterInterval{get{ return new PropertyOuterInterval(GetObject("OuterInterval"));}}
	}
}
