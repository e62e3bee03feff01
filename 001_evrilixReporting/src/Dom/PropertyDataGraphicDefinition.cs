using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyDataGraphicDefinition: DomItem
	{
		internal PropertyDataGraphicDefinition(DomItem item): base(item){}
		public string MinimumValue{get{ return GetProperty("MinimumValue");} set{SetProperty("MinimumValue", value);}}
		public string MaximumValue{get{ return GetProperty("MaximumValue");} set{SetProperty("MaximumValue", value);}}
		public PropertyDataGraphicBar Bar{get{ return new PropertyDataGraphicBar(GetObject("Bar"));}}
		public PropertyDataGraphicData Data{get{ return new PropertyDataGraphicData(GetObject("Data"));}}
		public PropertyDataGraphicIcon Icon{get{ return new PropertyDataGraphicIcon(GetObject("Icon"));}}
	}
}
