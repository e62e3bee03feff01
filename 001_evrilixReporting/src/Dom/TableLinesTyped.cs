namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="TableLineHeader"/>.
	/// <para>Inherits <see cref="CollectionTableLines"/>.</para>
	/// </summary>
	public class CollectionTableLinesHeader : CollectionTableLinesTBase<TableLineHeader>
	{
		internal CollectionTableLinesHeader(DomItem item) : base(item)
		{
		}

		internal override void InitializeList()
		{
			Clear();

			if (DomItem.IsGhostMode)
			{
				for (int i = 0; i < DomItem.GhostModeCollectionMap.Count; i++)
				{
					Insert(i, new TableLineHeader(DomItem.GhostModeCollectionMap[i]));
				}
			}
			else
			{
				for (int i = 0; i < DomItem.ItemCount; i++)
				{
					TableLineHeader line;
					line = new TableLineHeader(DomItem[i]);
					Insert(i, line);
				}
			}
		}

		/// <summary>
		/// Creates a <see cref="TableLineHeader"/> and adds it to the list.
		/// </summary>
		public TableLineHeader AddNew() { return new TableLineHeader(this); }
	}

	/// <summary>
	/// Contains all elements of type <see cref="TableLineFooter"/>.
	/// <para>Inherits <see cref="CollectionTableLines"/>.</para>
	/// </summary>
	public class CollectionTableLinesFooter : CollectionTableLinesTBase<TableLineFooter>
	{
		internal CollectionTableLinesFooter(DomItem item) : base(item)
		{
		}

		internal override void InitializeList()
		{
			Clear();
			if (DomItem.IsGhostMode)
			{
				for (int i = 0; i < DomItem.GhostModeCollectionMap.Count; i++)
				{
					Insert(i, new TableLineFooter(DomItem.GhostModeCollectionMap[i]));
				}
			}
			else
			{
				for (int i = 0; i < DomItem.ItemCount; i++)
				{
					TableLineFooter line;
					line = new TableLineFooter(DomItem[i]);
					Insert(i, line);
				}
			}
		}

		/// <summary>
		/// Creates a <see cref="TableLineFooter"/> and adds it to the list.
		/// </summary>
		public TableLineFooter AddNew() { return new TableLineFooter(this); }
	}

	/// <summary>
	/// Contains all elements of type <see cref="TableLineGroupHeader"/>.
	/// <para>Inherits <see cref="CollectionTableLines"/>.</para>
	/// </summary>
	public class CollectionTableLinesGroupHeader : CollectionTableLinesTBase<TableLineGroupHeader>
	{
		internal CollectionTableLinesGroupHeader(DomItem item) : base(item)
		{
		}

		internal override void InitializeList()
		{
			Clear();
			if (DomItem.IsGhostMode)
			{
				for (int i = 0; i < DomItem.GhostModeCollectionMap.Count; i++)
				{
					Insert(i, new TableLineGroupHeader(DomItem.GhostModeCollectionMap[i]));
				}
			}
			else
			{
				for (int i = 0; i < DomItem.ItemCount; i++)
				{
					TableLineGroupHeader line;
					line = new TableLineGroupHeader(DomItem[i]);
					Insert(i, line);
				}
			}
		}

		/// <summary>
		/// Creates a <see cref="TableLineGroupHeader"/> and adds it to the list.
		/// </summary>
		public TableLineGroupHeader AddNew() { return new TableLineGroupHeader(this); }
	}

	/// <summary>
	/// Contains all elements of type <see cref="TableLineGroupFooter"/>.
	/// <para>Inherits <see cref="CollectionTableLines"/>.</para>
	/// </summary>
	public class CollectionTableLinesGroupFooter : CollectionTableLinesTBase<TableLineGroupFooter>
	{
		internal CollectionTableLinesGroupFooter(DomItem item) : base(item)
		{
		}

		internal override void InitializeList()
		{
			Clear();
			if (DomItem.IsGhostMode)
			{
				for (int i = 0; i < DomItem.GhostModeCollectionMap.Count; i++)
				{
					Insert(i, new TableLineGroupFooter(DomItem.GhostModeCollectionMap[i]));
				}
			}
			else
			{
				for (int i = 0; i < DomItem.ItemCount; i++)
				{
					TableLineGroupFooter line;
					line = new TableLineGroupFooter(DomItem[i]);
					Insert(i, line);
				}
			}
		}

		/// <summary>
		/// Creates a <see cref="TableLineGroupFooter"/> and adds it to the list.
		/// </summary>
		public TableLineGroupFooter AddNew() { return new TableLineGroupFooter(this); }
	}
}
