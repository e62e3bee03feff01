/*
 * Wraps DOM nodes for collection variables in three levels: a variable with an "@"-prefixed
 * NamePrefix holds condition entries, and each entry holds columns with a NamePostfix and a
 * Result. Each wrapper is created against its owning collection: Initialize asks the collection
 * for a new DOM node, adopts its handle and parent, then inserts itself into the collection's list
 * at the matching position. Child collections are built lazily from the node's "Items" object, and
 * InitializeList runs once on first access. The variable wrapper passes itself down as the parent
 * of its entry collection.
 */
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
	/// <exclude />
	public class CollectionVariableColumn : DomItem
	{
		/// <exclude />
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		internal CollectionVariableColumn() { }

		internal CollectionVariableColumn(DomItem item) : base(item) { }

		/// <summary>
		/// Creates the DOM node and records the wrapper at the same index, so the two lists stay
		/// aligned. The public constructors pass Count, which appends.
		/// </summary>
		protected void Initialize(CollectionCollectionVariableColumns collectionCollectionVarColumns, int index)
		{
			DomItem newItem = collectionCollectionVarColumns.NewItem(index, "");

			this.domHandle = newItem.Handle;

			SetParentComponent(newItem.Parent);

			collectionCollectionVarColumns.Insert(index, this);
		}

		public CollectionVariableColumn(CollectionCollectionVariableColumns collectionCollectionVarColumns) : base(collectionCollectionVarColumns.DomItem, System.IntPtr.Zero)
		{
			Initialize(collectionCollectionVarColumns, collectionCollectionVarColumns.Count);
		}

		public CollectionVariableColumn(CollectionCollectionVariableColumns collectionCollectionVarColumns, int index) : base(collectionCollectionVarColumns.DomItem, System.IntPtr.Zero)
		{
			Initialize(collectionCollectionVarColumns, index);
		}


		/// <summary>
		/// Read and written as plain string properties of this column's DOM node.
		/// </summary>
		public string NamePostfix
		{
			get
			{
				return this.GetProperty("NamePostfix", true);
			}
			set											{ this.SetProperty("NamePostfix",value); }
		}


		public string Result
		{
			get
			{
				return this.GetProperty("Result", true);
			}
			set											{ this.SetProperty("Result",value); }
		}


	}

	/// <exclude />
	public class CollectionCollectionVariableColumns : DomCollectionBase<CollectionVariableColumn>
	{
		private CollectionVariable _parent;

		internal CollectionCollectionVariableColumns(DomItem item, CollectionVariable parent) : base(item)
		{
			_parent = parent;
		}

		/// <summary>
		/// Appends a column at the end and then writes its NamePostfix.
		/// </summary>
		public CollectionVariableColumn AddNew(string NamePostfix)
		{
			return new CollectionVariableColumn(this) { NamePostfix = NamePostfix };
		}

		internal CollectionVariableColumn AddNewUnconditional(string NamePostfix)
		{
			return new CollectionVariableColumn(this) { NamePostfix = NamePostfix };
		}
	}

	/// <exclude />
	public class CollectionVariableCollectionItem : DomItem
	{
		private CollectionVariable _parent;

		private CollectionCollectionVariableColumns		_items;


		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		internal CollectionVariableCollectionItem() { }

		internal CollectionVariableCollectionItem(DomItem item, CollectionVariable parent) : base(item)
		{
			_parent = parent;
		}

		internal CollectionVariableCollectionItem(DomItem item) : base(item) { }

		/// <summary>
		/// Both calls use index - 1, unlike the column and variable wrappers. For example, with 3
		/// existing entries, the Count-based constructors place the new entry at position 2, ahead
		/// of the current last entry.
		/// </summary>
		protected void Initialize(CollectionCollectionVariableCollectionItems collectionCollectionVarCollectionItems, int index)
		{
			DomItem newItem = collectionCollectionVarCollectionItems.NewItem(index - 1, "");

			this.domHandle = newItem.Handle;

			SetParentComponent(newItem.Parent);

			collectionCollectionVarCollectionItems.Insert(index - 1, this);
		}

		/// <summary>
		/// Unlike the public constructors, this one stores the owning variable, which the lazily
		/// built Items collection receives.
		/// </summary>
		internal CollectionVariableCollectionItem(CollectionCollectionVariableCollectionItems collectionCollectionVarCollectionItems, CollectionVariable parent) : base(collectionCollectionVarCollectionItems.DomItem, System.IntPtr.Zero)
		{
			Initialize(collectionCollectionVarCollectionItems, collectionCollectionVarCollectionItems.Count);
			this._parent = parent;
		}

		public CollectionVariableCollectionItem(CollectionCollectionVariableCollectionItems collectionCollectionVarCollectionItems) : base(collectionCollectionVarCollectionItems.DomItem, System.IntPtr.Zero)
		{
			Initialize(collectionCollectionVarCollectionItems, collectionCollectionVarCollectionItems.Count);
		}

		public CollectionVariableCollectionItem(CollectionCollectionVariableCollectionItems collectionCollectionVarCollectionItems, int index) : base(collectionCollectionVarCollectionItems.DomItem, System.IntPtr.Zero)
		{
			Initialize(collectionCollectionVarCollectionItems, index);
		}


		public string Condition
		{
			get
			{
				return this.GetProperty("Condition", true);
			}
			set											{ this.SetProperty("Condition",value); }
		}

		/// <summary>
		/// Built once from the DOM "Items" object and then cached; later changes go through the
		/// same instance.
		/// </summary>
		public CollectionCollectionVariableColumns Items
		{
			get										
			{
				if(this._items == null)
				{
					_items = new CollectionCollectionVariableColumns(this.GetObject("Items", true), _parent);
					_items.InitializeList();
				}
				return this._items;
			}
		}

	}

	/// <exclude />
	public class CollectionCollectionVariableCollectionItems : DomCollectionBase<CollectionVariableCollectionItem>
	{
		private CollectionVariable _parent;

		internal CollectionCollectionVariableCollectionItems(DomItem item, CollectionVariable parent) : base(item)
		{
			_parent = parent;
		}

		/// <summary>
		/// Count is checked after the constructor has already inserted the new entry. Once more
		/// than one entry exists, the new entry gets one postfix-only column for each column
		/// NamePostfix found on entry 0; Result values are not copied.
		/// </summary>
		public CollectionVariableCollectionItem AddNew(string condition)
		{
			CollectionVariableCollectionItem newItem = new CollectionVariableCollectionItem(this, this._parent) { Condition = condition };

			if (this.Count > 1)
			{
				foreach (CollectionVariableColumn varCollectionColumn in this.Items[0].Items)
				{
					newItem.Items.AddNewUnconditional(varCollectionColumn.NamePostfix);
				}
			}

			return newItem;
		}
	}

	/// <exclude />
	public class CollectionVariable : DomItem
	{

		private CollectionCollectionVariableCollectionItems _items;


		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		internal CollectionVariable() { }

		internal CollectionVariable(DomItem item) : base(item) { }

		protected void Initialize(CollectionCollectionVariables collectionCollectionVariables, int index)
		{
			DomItem newItem = collectionCollectionVariables.NewItem(index, "");

			this.domHandle = newItem.Handle;

			SetParentComponent(newItem.Parent);

			collectionCollectionVariables.Insert(index, this);
		}

		public CollectionVariable(CollectionCollectionVariables collectionCollectionVariables) : base(collectionCollectionVariables.DomItem, System.IntPtr.Zero)
		{
			Initialize(collectionCollectionVariables, collectionCollectionVariables.Count);
		}

		public CollectionVariable(CollectionCollectionVariables collectionCollectionVariables, int index) : base(collectionCollectionVariables.DomItem, System.IntPtr.Zero)
		{
			Initialize(collectionCollectionVariables, index);
		}


		public string NamePrefix
		{
			get
			{
				return this.GetProperty("NamePrefix", true);
			}
			set											{ this.SetProperty("NamePrefix",value); }
		}

		/// <summary>
		/// Lazily created with this variable as parent, so entries added through it receive the
		/// parent reference.
		/// </summary>
		public CollectionCollectionVariableCollectionItems Items
		{
			get										
			{
				if(this._items == null)
				{
					_items = new CollectionCollectionVariableCollectionItems(this.GetObject("Items", true), this);
					_items.InitializeList();
				}
				return this._items;
			}

		}


	}


	/// <exclude />
	public class CollectionCollectionVariables : DomCollectionBase<CollectionVariable>
	{
		internal CollectionCollectionVariables(DomItem item) : base(item) { }

		public CollectionVariable AddNew(string name)
		{
			if (!name.StartsWith("@"))
			{
				name = "@" + name;
			}
			return new CollectionVariable(this) { NamePrefix = name };
		}
	}



}
