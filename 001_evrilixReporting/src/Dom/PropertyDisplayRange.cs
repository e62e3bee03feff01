using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyDisplayRange: DomItem
	{
		internal PropertyDisplayRange(DomItem item): base(item){}
		public string Max{get{ return GetProperty("Max");} set{SetProperty("Max", value);}}
		public string Min{get{ return GetProperty("Min");} set{SetProperty("Min", value);}}
	}
}
