using evrilix.Reporting;

// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyTextItemBackground: DomItem
	{
		internal PropertyTextItemBackground(DomItem item): base(item){}
		public string Style{get{ return GetProperty("Style");} set{SetProperty("Style", value);}}
		public PropertyDrawingContents Bitmap{get{ return new PropertyDrawingContents(GetObject("Bitmap"));}}
		public string Color{get{ return GetProperty("Color");} set{SetProperty("Color", value);}}
		public string Color2{get{ return GetProperty("Color2");} set{SetProperty("Color2", value);}}
		public string Color3{get{ return GetProperty("Color3");} set{SetProperty("Color3", value);}}
		public string Pattern{get{ return GetProperty("Pattern");} set{SetProperty("Pattern", value);}}
	}
}
