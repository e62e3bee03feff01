using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyDistance: DomItem
	{
		internal PropertyDistance(DomItem item): base(item){}
		public string Automatic{get{ return GetProperty("Automatic");} set{SetProperty("Automatic", value);}}
		public string Value{get{ return GetProperty("Value");} set{SetProperty("Value", value);}}
	}
}
