using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyAlignment: DomItem
	{
		internal PropertyAlignment(DomItem item): base(item){}
		public string Contents{get{ return GetProperty("Contents");} set{SetProperty("Contents", value);}}
		public string BaseValue{get{ return GetProperty("BaseValue");} set{SetProperty("BaseValue", value);}}
		public PropertyLine BaseLine{get{ return new PropertyLine(GetObject("BaseLine"));}}
	}
}
