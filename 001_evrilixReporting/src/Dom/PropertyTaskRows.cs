using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyTaskRows: DomItem
	{
		internal PropertyTaskRows(DomItem item): base(item){}
		public PropertyFillingExt Background{get{ return new PropertyFillingExt(GetObject("Background"));}}
		public PropertyBar Bar{get{ return new PropertyBar(GetObject("Bar"));}}
		public PropertyFontExt Font{get{ return new PropertyFontExt(GetObject("Font"));}}
	}
}
