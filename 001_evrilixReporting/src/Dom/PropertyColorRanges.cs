using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyColorRanges: DomItem
	{
		internal PropertyColorRanges(DomItem item): base(item){}
		public string Automatic{get{ return GetProperty("Automatic");} set{SetProperty("Automatic", value);}}
		public string AbsoluteValues{get{ return GetProperty("AbsoluteValues");} set{SetProperty("AbsoluteValues", value);}}
		public PropertyFillingWithBitmap AutomaticFilling{get{ return new PropertyFillingWithBitmap(GetObject("AutomaticFilling"));}}
        public CollectionColorRangeItems List 
        { 
            get 
            { 
                CollectionColorRangeItems c = new CollectionColorRangeItems(GetObject("List")); 
                c.InitializeList();
                return c;
            }
        }
	}
}
