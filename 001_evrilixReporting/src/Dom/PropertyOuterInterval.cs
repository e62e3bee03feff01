using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyOuterInterval: DomItem
	{
		internal PropertyOuterInterval(DomItem item): base(item){}
		public string Contents{get{ return GetProperty("Contents");} set{SetProperty("Contents", value);}}
		public string Format{get{ return GetProperty("Format");} set{SetProperty("Format", value);}}
	}
}
