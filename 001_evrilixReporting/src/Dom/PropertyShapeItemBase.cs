using System;
using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the Items Property of ShapeDefinition Object. Also exposes the associated methods for this Systemvariable.
	/// </summary>
	public abstract class PropertyShapeItemBase : DomItem
	{
		internal PropertyShapeItemBase()
		{
		}
		internal PropertyShapeItemBase(DomItem item) : base(item)
		{
		}

		internal PropertyShapeItemBase(DomItem item, IntPtr handle) : base(item, handle)
		{
		}

		/// <summary>
		/// Gets or sets the condition.
		/// </summary>
		/// <value>The condition.</value>
		public string Condition
		{
			get { return GetProperty("Condition", true); }
			set { SetProperty("Condition", value); }
		}

		/// <summary>
		/// Gets or sets the name of the file.
		/// </summary>
		/// <value>The name of the file.</value>
		public string FileName
		{
			get { return GetProperty("Filename", true); }
			set { SetProperty("Filename", value); }
		}

		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		/// <value>The name.</value>
		public string Name
		{
			get { return GetProperty("Name", true); }
			set { SetProperty("Name", value); }
		}

		/// <summary>
		/// Gets the background.
		/// </summary>
		/// <value>The background.</value>
		public PropertyShapeBackground Background
		{
			get
			{
				return new PropertyShapeBackground(GetObject("Background", true));
			}
		}

		/// <summary>
		/// Gets the frame.
		/// </summary>
		/// <value>The frame.</value>
		public PropertyRectangleFrame Frame
		{
			get
			{
				return new PropertyRectangleFrame(GetObject("Frame", true));
			}
		}

	}
}
