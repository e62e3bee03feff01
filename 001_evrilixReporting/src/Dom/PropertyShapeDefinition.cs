using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the Projection, Data and shape lists in DomItem
	/// </summary>
	public class PropertyShapeDefinition : DomItem
	{
		internal PropertyShapeDefinition(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets the projection.
		/// </summary>
		/// <value>The projection.</value>
		public string Projection
		{
			get { return GetProperty("Projection", true); }
			set { SetProperty("Projection", value); }
		}

		/// <summary>
		/// Gets the data for the shape.
		/// </summary>
		/// <value>The data.</value>
		public PropertyShapeDefinitionData Data
		{
			get
			{
				return new PropertyShapeDefinitionData(GetObject("Data", true));
			}
		}

		/// <summary>
		/// Gets foreground shapes.
		/// </summary>
		/// <value>The foreground shapes.</value>
		public ForegroundShapes ForegroundShapes
		{
			get
			{
				return new ForegroundShapes(GetObject("ForegroundShapes", true));
			}
		}

		/// <summary>
		/// Gets background shapes.
		/// </summary>
		/// <value>The background shapes.</value>
		public BackgroundShapes BackgroundShapes
		{
			get
			{
				return new BackgroundShapes(GetObject("BackgroundShapes", true));
			}
		}
	}

	/// <summary>
	/// Contains list of foreground shapes in a shape list diagram
	/// </summary>
	public class ForegroundShapes : DomItem
	{
		CollectionForegroundShapesItems _items;

		/// <summary>
		/// Instantiates this instance.
		/// </summary>
		/// <param name="item">The item.</param>
		internal ForegroundShapes(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets the foreground shapes.
		/// </summary>
		/// <value>The items.</value>
		public CollectionForegroundShapesItems Items
		{
			get
			{
				if(_items == null)
				{
					_items = new CollectionForegroundShapesItems(GetObject("Items", true));

					_items.InitializeList();
				}
				return _items;
			}
		}
	}

	/// <summary>
	/// Contains list of background shapes in a shape list diagram
	/// </summary>
	public class BackgroundShapes : DomItem
	{
		CollectionBackgroundShapesItems _items;

		internal BackgroundShapes(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets the background shapes.
		/// </summary>
		/// <value>The items.</value>
		public CollectionBackgroundShapesItems Items
		{
			get
			{
				if (_items == null)
				{
					_items = new CollectionBackgroundShapesItems(GetObject("Items", true));

					_items.InitializeList();
				}
				return _items;
			}
		}
	}
}
