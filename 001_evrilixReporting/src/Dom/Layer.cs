using System;
using System.Linq;
using System.Drawing;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Object for layers within project structure.
    /// </summary>
    public class Layer : DomItem
    {

		[Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
		internal Layer() : base() { }
        
		internal Layer(DomItem item) : base(item) { }

		protected void Initialize(CollectionLayers layerCollection, int index)
		{
			DomItem handleItem = layerCollection.NewItem(index);

			domHandle = handleItem.Handle;

			SetParentComponent(handleItem.Parent);

			layerCollection.Insert(index, this);
		}

		/// <summary>
		/// Creates a new layer and adds it to the collection.
		/// </summary>
		/// <param name="layerCollection">Collection of layers.</param>
		public Layer(CollectionLayers layerCollection) : base(layerCollection.DomItem, IntPtr.Zero)
		{
			Initialize(layerCollection, layerCollection.Count);
		}

		/// <summary>
		/// Creates a new layer and adds it to the collection at a specific index.
		/// </summary>
		/// <param name="layerCollection">Collection of layers.</param>
		/// <param name="index">Index of the new layer in the collection.</param>
		public Layer(CollectionLayers layerCollection, int index) : base(layerCollection.DomItem, IntPtr.Zero)
		{
			Initialize(layerCollection, index);
		}


        /// <summary>
        /// Gets or sets the condition for the layer.
        /// </summary>
        /// <value>
        /// Condition for the layer.
        /// </value>
        public string Condition
		{
			get { return GetProperty("Condition"); }
			set { SetProperty("Condition", value); }
		}
		
		/// <summary>
		/// Gets or sets the AARRGGBB color value which is used to highlight element on the layer.
		/// </summary>
		/// <value>
		/// Highlight color of the layer.
		/// </value>
		public string Color
        {
            get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}


		/// <summary>
		/// Gets template name of the current layer if created from a template.
		/// </summary>
		/// <value>
		/// Template name of the current layer if created from a template.
		/// </value>
		public string FromTemplate
		{
			get { return GetProperty("FromTemplate"); }
		}


		/// <summary>
		/// Gets or sets the name of the layer which is shown in the user interface.
		/// </summary>
		/// <value>
		/// Name of the layer.
		/// </value>
		public string Name
        {
            get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}


		/// <summary>
		/// Gets or sets the layer's visibility state.
		/// </summary>
		/// <value>
		/// Layer visibility state.
		/// </value>
		public string Visible
		{
			get { return GetProperty("Visible"); }
			set { SetProperty("Visible", value); }
		}


        /// <summary>
        /// Gets or sets the layer identifier.
        /// </summary>
        /// <value>
        /// Layer identifier.
        /// </value>
        public string LayerId
		{
			get { return GetProperty("LayerID"); }
			[Browsable(false)]
			[EditorBrowsable(EditorBrowsableState.Never)]
			set { if (IsGhostMode) SetProperty("LayerID", value); }
		}


    }
}
