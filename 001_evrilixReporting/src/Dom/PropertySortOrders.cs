using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertySortOrders: DomItem
	{
		internal PropertySortOrders(DomItem item): base(item){}
		public string Ascending{get{ return GetProperty("Ascending");} set{SetProperty("Ascending", value);}}
		public string Descending{get{ return GetProperty("Descending");} set{SetProperty("Descending", value);}}
	}
}
