using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyLabels: DomItem
	{
        internal PropertyLabels() {}
		internal PropertyLabels(DomItem item): base(item){}
		public string Visible{get{ return GetProperty("Visible");} set{SetProperty("Visible", value);}}
        public CollectionTextItems List 
        { 
            get 
            { 
                CollectionTextItems c = new CollectionTextItems(GetObject("List")); 
                c.InitializeList();
                return c;
            }
        }
	}
}
