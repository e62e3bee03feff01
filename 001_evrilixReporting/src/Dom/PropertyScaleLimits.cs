using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyScaleLimits: DomItem
	{
		internal PropertyScaleLimits(DomItem item): base(item){}
		public string Value{get{ return GetProperty("Value");} set{SetProperty("Value", value);}}
		public string FitToDistance{get{ return GetProperty("FitToDistance");} set{SetProperty("FitToDistance", value);}}
	}
}
