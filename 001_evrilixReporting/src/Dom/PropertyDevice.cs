using System.Collections.Generic;
using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Describes the device on which the List &amp; Label project should be printed. If this item is undefined, the project can be printed on almost any printer.
	/// </summary>
	public class PropertyDevice : DomItem
	{
		internal PropertyDevice(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// The device-specific name of the printer driver needed (e.g. "Microsoft Office Document Image Writer", on Unix-based systems with CUPS this is usually "Default").
		/// </summary>
		/// <value>The name.</value>
		public string Name
		{
			get { return GetProperty("Name", true); }
			set { SetProperty("Name", value); }
		}
		/// <summary>
		/// Sets or gets the printer driver's DEVMODE structure (Base64 encoded), when it is a Windows printer driver (undocumented).
		/// </summary>
		/// <value>The devmode.</value>
		public string Devmode
		{
			get { return GetProperty("Devmode", false); }
			set { SetProperty("Devmode", value); }
		}
		/// <summary>
		/// Sets or gets the printer driver's extended settings (Base64 encoded) retrieved by LlPrinterDialog (undocumented).
		/// </summary>
		/// <value>The extra data.</value>
		public string ExtraData
		{
			get { return GetProperty("ExtraData", false); }
			set { SetProperty("ExtraData", value); }
		}
	}
}
