using evrilix.Reporting;

// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyAlphaBlendableItem: DomItem
	{
		internal PropertyAlphaBlendableItem(DomItem item): base(item){}
		public string Alpha{get{ return GetProperty("Alpha");} set{SetProperty("Alpha", value);}}
		public string Color{get{ return GetProperty("Color");} set{SetProperty("Color", value);}}
		public string Style{get{ return GetProperty("Style");} set{SetProperty("Style", value);}}
	}
}
