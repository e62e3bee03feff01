using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyPosition: DomItem
	{
		internal PropertyPosition(DomItem item): base(item){}
		public string Horizontal{get{ return GetProperty("Horizontal");} set{SetProperty("Horizontal", value);}}
		public string Vertical{get{ return GetProperty("Vertical");} set{SetProperty("Vertical", value);}}
	}
}
