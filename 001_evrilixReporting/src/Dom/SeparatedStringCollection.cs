using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Implements a string collection that is kept in sync with a tab separated string property within a DomItem
	/// </summary>
	public class SeparatedStringCollection : Collection<string>
	{
		DomItem _parent = null;
		public SeparatedStringCollection(DomItem parent, string propertyName) : this(parent, propertyName, "\t")
		{
		}

		string _propertyName = string.Empty;
		string _separator = string.Empty;

		/// <summary>
		/// Initializes a new instance of the <see cref="SeparatedStringCollection"/> class.
		/// </summary>
		/// <param name="parent">The parent.</param>
		/// <param name="propertyName">Name of the property.</param>
		/// <param name="separator"></param>
		public SeparatedStringCollection(DomItem parent, string propertyName, string separator)
		{
			_parent = parent;
			_propertyName = propertyName;
			_separator = separator;

			string[] items = _parent.GetProperty(_propertyName, true).Split(new[] { _separator }, StringSplitOptions.RemoveEmptyEntries);

			foreach (string item in items)
				Items.Add(item);
		}

		protected override void InsertItem(int index, string item)
		{
			base.InsertItem(index, item);

			SetTabSeparatedString();
		}

		/// <summary>
		/// Copies the content from another SeperatedStringCollection object.
		/// </summary>
		/// <param name="source">SeparatedStringCollection to copy contents from</param>
		/// <remarks>
		/// Using this Method ensures that the list is not only equal within its NDR representation
		/// but also in the underlying List&amp;Label Designer COM control as well.
		/// </remarks>
		public void CopyFrom(SeparatedStringCollection source)
		{
			_parent.SetProperty(_propertyName, string.Empty);
			Clear();

			if (source.Count > 0)
			{
				foreach (string s in source.Items)
				{
					base.InsertItem(Count, s);
				}
				SetTabSeparatedString();
			}
		}

		protected override void RemoveItem(int index)
		{
			base.RemoveItem(index);

			SetTabSeparatedString();
		}

		protected override void ClearItems()
		{
			base.ClearItems();

			SetTabSeparatedString();
		}

		protected override void SetItem(int index, string item)
		{
			base.SetItem(index, item);

			SetTabSeparatedString();
		}

		private void SetTabSeparatedString()
		{
			string[] array = new string[Count];
			this.CopyTo(array, 0);

			string combinedItems = string.Join(_separator, array);

			_parent.SetProperty(_propertyName, combinedItems);
		}
	}
}
