using System.Reflection;
using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyPointer: DomItem
	{
		internal PropertyPointer(DomItem item): base(item){}
		public string Color{get{ return GetProperty("Color");} set{SetProperty("Color", value);}}
		public string Size
		{
			get
			{
				try {return GetProperty("Size");} 
				catch(TargetInvocationException) {return null;}
				catch(LL_UnknownProperty_Exception) {return null;}
			}
			set{SetProperty("Size", value);}
		}
		public string Style{get{ return GetProperty("Style");} set{SetProperty("Style", value);}}

        public PropertyFillingExt Background
        {
            get 
            {
                try
                {
                    return new PropertyFillingExt(GetObject("Background"));
                }
                catch (TargetInvocationException) { return null;}
                catch (LL_UnknownProperty_Exception) {return null;}
            }
        }
		public PropertyDisplayRange DisplayRange
        {
            get 
            {
                try
                {
                    return new PropertyDisplayRange(GetObject("DisplayRange"));
                }
                catch (TargetInvocationException) {return null;}
                catch (LL_UnknownProperty_Exception) {return null;}
            }
        }
	}
}
