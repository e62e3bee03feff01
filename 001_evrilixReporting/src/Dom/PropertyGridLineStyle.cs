using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyGridLineStyle: DomItem
	{
		internal PropertyGridLineStyle(DomItem item): base(item){}
		public string LineWidth
		{
			get
			{
				return GetProperty("LineWidth", false);
			}
			set
			{
				try {
					SetProperty("LineWidth", value);
				}
				catch(LL_UnknownProperty_Exception) {}
			}
		}
		public string GridLineStyleColor
		{
			get
			{
				return GetProperty("GridLineStyleColor", false);
			}
			set
			{
				try {
					SetProperty("GridLineStyleColor", value);
				}
				catch(LL_UnknownProperty_Exception) {}
			}
		}
	}
}
