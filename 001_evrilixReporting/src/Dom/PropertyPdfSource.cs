using System;
using System.CodeDom;
using System.Runtime.InteropServices;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the file info, mode, formula, etc. of a PDF source in DomItem
	/// </summary>
	public class PropertyPdfSource : DomItem
	{
		internal PropertyPdfSource()
		{
		}

		internal PropertyPdfSource(DomItem item) : base(item)
		{
		}
		public PropertyDrawingFileInfo FileInfo
		{
			get
			{
				return new PropertyDrawingFileInfo(GetObject("FileInfo", true));
			}
		}
		public PropertyDisplay Display
		{
			get
			{
				return new PropertyDisplay(GetObject("Display", true));
			}
		}
		private string GetEmbeddedContentAsString { get { return GetProperty("Stream", true); } }

		/// <summary>
		/// Gets or sets the embedded content (the .pdf file itself )
		/// </summary>
		/// <value>The embedded contents.</value>
		public Byte[] EmbeddedContents
		{
			get
			{
				IntPtr pBinary = IntPtr.Zero;

				try
				{
					string str = GetEmbeddedContentAsString;
					Byte[] arr = new Byte[str.Length];
					pBinary = Marshal.AllocHGlobal(str.Length);
					LlCore.LlConvertStringToBLOB(str, pBinary, str.Length);

					Marshal.Copy(pBinary, arr, 0, str.Length);
					return arr;
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
				finally
				{
					if (pBinary != IntPtr.Zero)
						Marshal.FreeHGlobal(pBinary);
				}
			} 
			set
			{
				IntPtr pBinary = IntPtr.Zero;

				try
				{
					pBinary = Marshal.AllocHGlobal(value.Length);
					Marshal.Copy(value, 0, pBinary, value.Length);

					SetProperty("Stream", LlCore.LlConvertBLOBToString(pBinary, value.Length, true));

					if (value.Length != 0)
					{
						// set some properties
						Embedded = "true";
						Mode = "0"; // LL_PDFSOURCE_MODE_VERBATIM
						FileInfo.FileName = "<embedded>";
					}
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
				finally
				{
					if (pBinary != IntPtr.Zero)
						Marshal.FreeHGlobal(pBinary);
				}
			}
		}

		/// <summary>
		/// Gets or sets the mode.
		/// </summary>
		/// <value>The mode.</value>
		public string Mode
		{
			get { return GetProperty("Mode", true); }
			set { SetProperty("Mode", value); }
		}

		/// <summary>
		/// Gets or sets the formula.
		/// </summary>
		/// <value>The formula.</value>
		public string Formula
		{
			get { return GetProperty("Formula", true); }
			set { SetProperty("Formula", value); }
		}

		/// <summary>
		/// Gets or sets the variable.
		/// </summary>
		/// <value>The variable.</value>
		public string Variable
		{
			get { return GetProperty("Variable", true); }
			set { SetProperty("Variable", value); }
		}

		/// <summary>
		/// Gets or sets the page range.
		/// </summary>
		/// <value>The page range.</value>
		public string PageRange
		{
			get { return GetProperty("PageRange", true); }
			set { SetProperty("PageRange", value); }
		}

		/// <summary>
		/// Gets or sets the password.
		/// </summary>
		/// <value>The password.</value>
		public string Password
		{
			get { return GetProperty("Password", true); }
			set { SetProperty("Password", value); }
		}

		/// <summary>
		/// Gets or sets the embedded.
		/// </summary>
		/// <value>The embedded.</value>
		public string Embedded
		{
			get { return GetProperty("Embedded", true); }
			set { SetProperty("Embedded", value); }
		}

		/// <summary>
		/// Gets or sets the pagebreak.
		/// </summary>
		/// <value>The pagebreak.</value>
		public string Pagebreak
		{
			get 
			{
				try
				{
					return GetProperty("Pagebreak", true);
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
			set 
			{ 
				try
				{
					SetProperty("Pagebreak", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Gets or sets the font mode.
		/// </summary>
		/// <value>The font mode.</value>
		public string FontMode
		{
			get { return GetProperty("FontMode", true); }
			set { SetProperty("FontMode", value); }
		}
	}
}
