using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyTableArea: DomItem
	{
		internal PropertyTableArea(DomItem item): base(item){}
		public PropertyCell DurationCell{get{ return new PropertyCell(GetObject("DurationCell"));}}
		public PropertyCell EndDateCell{get{ return new PropertyCell(GetObject("EndDateCell"));}}
		public PropertyIndexCell IndexCell{get{ return new PropertyIndexCell(GetObject("IndexCell"));}}
		public PropertyLabelCell LabelCell{get{ return new PropertyLabelCell(GetObject("LabelCell"));}}
		public PropertyCell PercentageCompleteCell{get{ return new PropertyCell(GetObject("PercentageCompleteCell"));}}
		public PropertyCell StartDateCell{get{ return new PropertyCell(GetObject("StartDateCell"));}}
	}
}
