using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyGridMode: DomItem
	{
		internal PropertyGridMode(DomItem item): base(item){}
		public string Mode
		{
			get
			{
				return GetProperty("Mode", false);
			}
			set
			{
				try {
					SetProperty("Mode", value);
				}
				catch(LL_UnknownProperty_Exception) {}
			}
		}
		public PropertyGridLineStyle GridLineStyleDiagram{get{ return new PropertyGridLineStyle(GetObject("GridLineStyleDiagram"));}}
		public PropertyGridLineStyle GridLineStyleTable{get{ return new PropertyGridLineStyle(GetObject("GridLineStyleTable"));}}
	}
}
