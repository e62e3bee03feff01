using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyCell: DomItem, IDomItemWithOutputFormatter
	{
		internal PropertyCell(DomItem item): base(item){}
		public string Visible{get{ return GetProperty("Visible");} set{SetProperty("Visible", value);}}
		public string MaxWidth{get{ return GetProperty("MaxWidth");} set{SetProperty("MaxWidth", value);}}
		public string MinWidth{get{ return GetProperty("MinWidth");} set{SetProperty("MinWidth", value);}}

        public PropertyOutputFormatterBase OutputFormatter 
        {   
            get
            { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter"))); }
            internal set
            { ReplaceObject("OutputFormatter", value); }
        }

        public string Title { get { return GetProperty("Title"); } set { SetProperty("Title", value); } }
	}
}
