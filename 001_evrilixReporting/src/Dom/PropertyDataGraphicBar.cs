using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyDataGraphicBar: DomItem
	{
		internal PropertyDataGraphicBar(DomItem item): base(item){}
		public string AlignmentVertical{get{ return GetProperty("AlignmentVertical");} set{SetProperty("AlignmentVertical", value);}}
		public string Condition{get{ return GetProperty("Condition");} set{SetProperty("Condition", value);}}
		public string Height{get{ return GetProperty("Height");} set{SetProperty("Height", value);}}
		public string Rounding{get{ return GetProperty("Rounding");} set{SetProperty("Rounding", value);}}
		public PropertyAlignment Alignment{get{ return new PropertyAlignment(GetObject("Alignment"));}}
		public PropertyColorRanges ColorRanges{get{ return new PropertyColorRanges(GetObject("ColorRanges"));}}
	}
}
