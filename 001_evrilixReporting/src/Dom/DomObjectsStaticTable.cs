/*
 * Wrappers over DomItem for barcode settings. PropertyBarcodeSource holds the shared keys, and
 * each symbology subclass adds its own string settings under fixed keys. Nested premium-address
 * and EPC settings are reached by wrapping GetObject results anew on each access, with no caching.
 * BarcodeType converts between the stored number and LlBarcodeType by a fixed offset of
 * 0x40000000.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Derives from PropertyTableFieldBarCodeSource rather than PropertyBarcodeSource. The nested
	/// wrapper has no catch for LL_UnknownProperty_Exception, unlike the optional wrappers that
	/// return null.
	/// </summary>
	public class PropertyTableFieldPremiumAddressBarcodeSource : PropertyTableFieldBarCodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyTableFieldPremiumAddressBarcodeSource() { }
		internal PropertyTableFieldPremiumAddressBarcodeSource(DomItem item) : base(item) { }
		#endregion

		/// <summary>
		/// A new PropertyPremiumAdress is created on every read, so two reads give distinct wrapper
		/// objects over the same GetObject result.
		/// </summary>
		public PropertyPremiumAdress PremiumAdress => new PropertyPremiumAdress(this.GetObject("PremiumAdress"));
	}
	/// <summary>
	/// Table-field counterpart of PropertyEPCBarcodeSource; EPC is likewise rebuilt on each access.
	/// </summary>
	public class PropertyTableFieldEPCBarcodeSource : PropertyTableFieldBarCodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyTableFieldEPCBarcodeSource() { }
		internal PropertyTableFieldEPCBarcodeSource(DomItem item) : base(item) { }
		#endregion

		public PropertyEPC EPC => new PropertyEPC(this.GetObject("EPC"));
	}

	public class PropertyQRBarcodeSource : PropertyBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyQRBarcodeSource() { }
		internal PropertyQRBarcodeSource(DomItem item) : base(item) { }
		#endregion

		/// <summary>
		/// QR settings are passed through as raw strings, with no parsing or range check in this
		/// class.
		/// </summary>
		public string CorrectionLevel
		{
			get { return this.GetProperty("CorrectionLevel"); }
			set { this.SetProperty("CorrectionLevel", value); }
		}
		public string Encoding
		{
			get { return this.GetProperty("Encoding"); }
			set { this.SetProperty("Encoding", value); }
		}
		public string FNC1Mode
		{
			get { return this.GetProperty("FNC1Mode"); }
			set { this.SetProperty("FNC1Mode", value); }
		}
		public string PreferredVersion
		{
			get { return this.GetProperty("PreferredVersion"); }
			set { this.SetProperty("PreferredVersion", value); }
		}
	}

	public class PropertyAztecBarcodeSource : PropertyBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyAztecBarcodeSource() { }
		internal PropertyAztecBarcodeSource(DomItem item) : base(item) { }
		#endregion

		public string DataLayer
		{
			get { return this.GetProperty("DataLayer"); }
			set { this.SetProperty("DataLayer", value); }
		}
	}

	public class PropertyDatamatrixBarcodeSource : PropertyBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyDatamatrixBarcodeSource() { }
		internal PropertyDatamatrixBarcodeSource(DomItem item) : base(item) { }
		#endregion

		public string PreferredFormat
		{
			get { return this.GetProperty("PreferredFormat"); }
			set { this.SetProperty("PreferredFormat", value); }
		}
		public string Encoding
		{
			get { return this.GetProperty("Encoding"); }
			set { this.SetProperty("Encoding", value); }
		}
	}

	public class PropertyMaxicodeBarcodeSource : PropertyBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyMaxicodeBarcodeSource() { }
		internal PropertyMaxicodeBarcodeSource(DomItem item) : base(item) { }
		#endregion

		public string MaxicodeMode
		{
			get { return this.GetProperty("MaxicodeMode"); }
			set { this.SetProperty("MaxicodeMode", value); }
		}
		public string PolygonFillRate
		{
			get { return this.GetProperty("PolygonFillRate"); }
			set { this.SetProperty("PolygonFillRate", value); }
		}
	}

	/// <summary>
	/// Adds nothing of its own; it inherits MaxicodeMode and PolygonFillRate from the Maxicode
	/// source.
	/// </summary>
	public class PropertyMaxicodeUPSBarcodeSource : PropertyMaxicodeBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyMaxicodeUPSBarcodeSource() { }
		internal PropertyMaxicodeUPSBarcodeSource(DomItem item) : base(item) { }
		#endregion
	}

	public class PropertyCodablockFBarcodeSource : PropertyBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyCodablockFBarcodeSource() { }
		internal PropertyCodablockFBarcodeSource(DomItem item) : base(item) { }
		#endregion

		public string DataLength
		{
			get { return this.GetProperty("DataLength"); }
			set { this.SetProperty("DataLength", value); }
		}
	}

	public class PropertyMicroPDF417BarcodeSource : PropertyBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyMicroPDF417BarcodeSource() { }
		internal PropertyMicroPDF417BarcodeSource(DomItem item) : base(item) { }
		#endregion

		public string Format
		{
			get { return this.GetProperty("Format"); }
			set { this.SetProperty("Format", value); }
		}
		public string Encoding
		{
			get { return this.GetProperty("Encoding"); }
			set { this.SetProperty("Encoding", value); }
		}
		public string YToXRatio
		{
			get { return this.GetProperty("YToXRatio"); }
			set { this.SetProperty("YToXRatio", value); }
		}
	}

	public class PropertyPDF417BarcodeSource : PropertyBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyPDF417BarcodeSource() { }
		internal PropertyPDF417BarcodeSource(DomItem item) : base(item) { }
		#endregion

		public string ErrorCorrection
		{
			get { return this.GetProperty("ErrorCorrection"); }
			set { this.SetProperty("ErrorCorrection", value); }
		}
		public string YToXRatio
		{
			get { return this.GetProperty("YToXRatio"); }
			set { this.SetProperty("YToXRatio", value); }
		}
		public string ColumnCount
		{
			get { return this.GetProperty("ColumnCount"); }
			set { this.SetProperty("ColumnCount", value); }
		}
		/// <summary>
		/// Reads true only for the exact string "True"; null, empty or any other text reads as
		/// false. Writes store "True" or "False".
		/// </summary>
		public bool Truncated
		{
			get { return this.GetProperty("Truncated") == "True"; }
			set { this.SetProperty("Truncated", value ? "True" : "False"); }
		}
	}

	/// <summary>
	/// Same nested premium-address wrapper as the table-field variant, but on the plain
	/// PropertyBarcodeSource base.
	/// </summary>
	public class PropertyPremiumAddressBarcodeSource : PropertyBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyPremiumAddressBarcodeSource() { }
		internal PropertyPremiumAddressBarcodeSource(DomItem item) : base(item) { }
		#endregion

		public PropertyPremiumAdress PremiumAdress => new PropertyPremiumAdress(this.GetObject("PremiumAdress"));
	}

	public class PropertyEPCBarcodeSource : PropertyBarcodeSource
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyEPCBarcodeSource() { }
		internal PropertyEPCBarcodeSource(DomItem item) : base(item) { }
		#endregion

		public PropertyEPC EPC => new PropertyEPC(this.GetObject("EPC"));
	}

	#region PropertyBarcodeSource
	public class PropertyBarcodeSource : DomItem
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyBarcodeSource() { }
		internal PropertyBarcodeSource(DomItem item) : base(item) { }
		#endregion
		public string Formula
		{
			get { return this.GetProperty("Formula"); }
			set { this.SetProperty("Formula", value); }
		}

		public string Mode
		{
			get { return this.GetProperty("Mode"); }
			set { this.SetProperty("Mode", value); }
		}

		public string Text
		{
			get { return this.GetProperty("Text"); }
			set { this.SetProperty("Text", value); }
		}

		/// <summary>
		/// The item stores the type as a number 0x40000000 lower than the LlBarcodeType value; the
		/// getter adds the offset back and the setter removes it.
		/// </summary>
		public LlBarcodeType BarcodeType
		{
			get
			{
				string strProp = this.GetProperty("BarcodeType");
				// An empty or null stored value reads as EAN128; non-numeric text makes int.Parse
				// throw. For example, stored "3" becomes 3 + 0x40000000 = 1073741827, which
				// Enum.Parse accepts as a numeric string even if no enum member has that value.
				return !string.IsNullOrEmpty(strProp) ? (LlBarcodeType)Enum.Parse(typeof(LlBarcodeType), string.Format("{0}", int.Parse(strProp) + unchecked((int)0x40000000))) : LlBarcodeType.EAN128;
			}
			// Inverse of the getter: the enum's int value minus 0x40000000 is stored as decimal
			// text, so a round trip returns the same member.
			set { this.SetProperty("BarcodeType", string.Format("{0}", (int)value - unchecked((int)0x40000000))); }
		}
		public string Variable
		{
			get { return this.GetProperty("Variable"); }
			set { this.SetProperty("Variable", value); }
		}
	}
	#endregion
}
