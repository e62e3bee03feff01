using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyTickmarksExt: DomItem
	{
		internal PropertyTickmarksExt(DomItem item): base(item){}
		public string Visible{get{ return GetProperty("Visible");} set{SetProperty("Visible", value);}}
		public string Color{get{ return GetProperty("Color");} set{SetProperty("Color", value);}}
		public string DetailLevel{get{ return GetProperty("DetailLevel");} set{SetProperty("DetailLevel", value);}}
		public string SubTickPosition{get{ return GetProperty("SubTickPosition");} set{SetProperty("SubTickPosition", value);}}
		public string TickWidth{get{ return GetProperty("TickWidth");} set{SetProperty("TickWidth", value);}}
		public PropertyDisplayRange DisplayRange{get{ return new PropertyDisplayRange(GetObject("DisplayRange"));}}
		public PropertyFillingExt Filling{get{ return new PropertyFillingExt(GetObject("Filling"));}}
		public PropertyDistance Distance{get{ return new PropertyDistance(GetObject("Distance"));}}
	}
}
