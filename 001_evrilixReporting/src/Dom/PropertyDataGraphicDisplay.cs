using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyDataGraphicDisplay: DomItem, IDomItemWithOutputFormatter
	{
		internal PropertyDataGraphicDisplay(DomItem item): base(item){}
		public string Condition{get{ return GetProperty("Condition");} set{SetProperty("Condition", value);}}
		public string Alignment{get{ return GetProperty("Alignment");} set{SetProperty("Alignment", value);}}
		public PropertyFontExt Font{get{ return new PropertyFontExt(GetObject("Font"));}}

        public PropertyOutputFormatterBase OutputFormatter 
        {
            get
            { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter"))); }
            internal set
            { ReplaceObject("OutputFormatter", value); }
        } 
	}
}
