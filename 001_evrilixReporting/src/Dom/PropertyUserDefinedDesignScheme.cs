/*
 * Exposes a design scheme's background and foreground color lists, each wrapper created on first
 * access and then cached.
 */
using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the background and foreground colors of a user defined design scheme in DomItem
	/// </summary>
	public class PropertyUserDefinedDesignScheme : DomItem
	{
		/// <summary>
		/// These stay null until first read, so GetObject runs once and later reads return the same
		/// wrapper.
		/// </summary>
		PropertyDesignSchemeColors _backgroundColors = null;
		PropertyDesignSchemeColors _foregroundColors = null;

		internal PropertyUserDefinedDesignScheme(DomItem item) : base(item)
		{
		}

		public PropertyDesignSchemeColors BackgroundColors
		{
			get
			{
				if (_backgroundColors == null)
					_backgroundColors = new PropertyDesignSchemeColors(GetObject("BackgroundColors", true)); 
				return _backgroundColors;
			}
		}

		public PropertyDesignSchemeColors ForegroundColors
		{
			get
			{
				if (_foregroundColors == null)
					_foregroundColors = new PropertyDesignSchemeColors(GetObject("ForegroundColors", true));
				return _foregroundColors;
			}
		}
	}
}
