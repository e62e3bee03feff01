using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the All and Data properties in DomItem
	/// </summary>
	public class PropertyDefaultValues : DomItem
	{
		internal PropertyDefaultValues(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets a value indicating whether to read all entries.
		/// </summary>
		/// <value><c>true</c> if all; otherwise, <c>false</c>.</value>
		public bool All
		{
			get { return (GetProperty("All", true) == "True" ? true : false); }
			set { SetProperty("All", (value == true ? "True" : "False")); }
		}

		/// <summary>
		/// Gets or sets the data.
		/// </summary>
		/// <value>The data.</value>
		public string Data
		{
			get { return GetProperty("Data", true); }
			set { SetProperty("Data", value); }
		}
	}
}
