using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyBar: DomItem
	{
		internal PropertyBar(DomItem item): base(item){}
		public string EndTicks
		{
			get
			{
				return GetProperty("EndTicks", false);
			}
			set
			{
				try {
					SetProperty("EndTicks", value);
				}
				catch(LL_UnknownProperty_Exception) {}
			}
		}
        PropertyFillingWithBitmap FillingFinished{get{ return new PropertyFillingWithBitmap(GetObject("FillingFinished"));}}
		public string HeightFinished{get{ return GetProperty("HeightFinished");} set{SetProperty("HeightFinished", value);}}
		public string HeightUnfinished{get{ return GetProperty("HeightUnfinished");} set{SetProperty("HeightUnfinished", value);}}
		public string Rounding{get{ return GetProperty("Rounding");} set{SetProperty("Rounding", value);}}
        PropertyFillingWithBitmap FillingUnfinished{get{ return new PropertyFillingWithBitmap(GetObject("FillingUnfinished"));}}
	}
}
