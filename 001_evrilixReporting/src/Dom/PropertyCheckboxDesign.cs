using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyCheckboxDesign: DomItem
	{
		internal PropertyCheckboxDesign(DomItem item): base(item){}
		public PropertyCheckboxItemFor ItemForFalse{get{ return new PropertyCheckboxItemFor(GetObject("ItemForFALSE"));}}
		public PropertyCheckboxItemFor ItemForNull{get{ return new PropertyCheckboxItemFor(GetObject("ItemForNULL"));}}
		public PropertyCheckboxItemFor ItemForTrue{get{ return new PropertyCheckboxItemFor(GetObject("ItemForTRUE"));}}
	}
}
