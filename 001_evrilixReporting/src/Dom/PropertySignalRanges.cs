using evrilix.Reporting;

// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertySignalRanges<T>: DomItem where T : SignalItemBase
	{
        internal PropertySignalRanges() {}
		internal PropertySignalRanges(DomItem item): base(item){}
		public string Visible{get{ return GetProperty("Visible");} set{SetProperty("Visible", value);}}
		public PropertyDisplayRange DisplayRange{get{ return new PropertyDisplayRange(GetObject("DisplayRange"));}}
        public CollectionSignalItems List 
        { 
            get 
            { 
                CollectionSignalItems c = new CollectionSignalItems(GetObject("List")); 
                c.InitializeList();
                return c;
            }
        }
	}
}
