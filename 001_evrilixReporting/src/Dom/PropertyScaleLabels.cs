using System.Reflection;
using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyScaleLabels: DomItem, IDomItemWithOutputFormatter
	{
		internal PropertyScaleLabels(DomItem item): base(item){}
		public string Visible{get{ return GetProperty("Visible");} set{SetProperty("Visible", value);}}
		public string Alignment
		{
			get
			{
				return GetProperty("Alignment", false);
			}
			set
			{
				try {
					SetProperty("Alignment", value);
				}
				catch(LL_UnknownProperty_Exception) {}
			}
		}
		public PropertyOutputFormatterBase OutputFormatter
		{
			get
			{ return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter"))); }
			internal set
			{ ReplaceObject("OutputFormatter", value); }
		}
		public string Rotated
		{
			get
			{
				try {return GetProperty("Rotated");} 
				catch(TargetInvocationException) {return null;}
				catch(LL_UnknownProperty_Exception) {return null;}
			}
			set{SetProperty("Rotated", value);}
		}
		public string SizeAdjustment{get{ return GetProperty("SizeAdjustment");} set{SetProperty("SizeAdjustment", value);}}
		public PropertyDisplayRange DisplayRange{get{ return new PropertyDisplayRange(GetObject("DisplayRange"));}}
		public PropertyFontExt Font{get{ return new PropertyFontExt(GetObject("Font"));}}
	}
}
