using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="Layer"/>.
	/// </summary>
	public class CollectionLayers : DomCollectionBase<Layer>
	{
		internal CollectionLayers(DomItem item) : base(item) { }

		internal CollectionLayers() : base() { }

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override void CopyFrom(DomCollectionBase<Layer> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			if (!Helper.ObjectsAreOfEqualType(this, source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			CollectionLayers l = (CollectionLayers)source;

			if (Count != 0)
				Clear();

			int i = 0;
			for (int j = 0; j < source.Count; j++)
			{
				if (l[j].FromTemplate != "True")
				{
					NewItem(i, source.GetItem(j).InternalObjectType);
					i++;
				}

			}
			InitializeList();

			i = 0;
			for (int j = 0; j < source.Count; j++)
			{
				if (l[j].FromTemplate != "True")
				{
					this.GetItem(i).CopyFrom(source.GetItem(j), false, overwriteInternalId, forceSaveInvalidFormula);
					i++;
				}
			}
		}

		/// <summary>
		/// Creates and adds a <see cref="Layer"/>.
		/// </summary>
		public Layer AddNew() { return new Layer(this); }

		/// <summary>
		/// Returns a layer by specified name.
		/// </summary>
		/// <param name="layerName">The name of the layer.</param>
		protected Layer GetLayer(string layerName)
		{
			foreach (Layer item in this)
			{
				if (item.Name == layerName)
					return item;
			}
			return null;
		}

		/// <summary>
		/// Returns a layer by specified name.
		/// </summary>
		/// <param name="layerName">The name of the layer.</param>
		public Layer this[string layerName]
		{
			get
			{
				return GetLayer(layerName);
			}
		}
	}
}
