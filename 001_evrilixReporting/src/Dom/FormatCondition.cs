namespace evrilix.Reporting.Dom
{
    using System;

    /// <summary>
    /// Represents a color range condition.
    /// </summary>
    public class ColorRangeItem : DomItem
    {
        internal ColorRangeItem()
        {
        }

        internal ColorRangeItem(DomItem item)
            : base(item)
        {
        }


        /// <exclude />
        protected void Initialize(CollectionColorRangeItems colorRangeCollection, int index)
        {
            DomItem item = colorRangeCollection.NewItem(index, "");
            this.domHandle = item.Handle;
            this.SetParentComponent(item.Parent);

            colorRangeCollection.Insert(index, this);
        }


        /// <summary>
        /// Adds a new ColorRangeItem to the end of the given collection.
        /// </summary>
        /// <param name="colorRangeCollection">The collection to be extended.</param>
        public ColorRangeItem(CollectionColorRangeItems colorRangeCollection) : base(colorRangeCollection.DomItem, IntPtr.Zero)
        {
            Initialize(colorRangeCollection, colorRangeCollection.Count);
        }

        
        /// <summary>
        /// Creates or retrieves a ColorRangeItem at the specified index.
        /// </summary>
        /// <param name="colorRangeCollection">The collection to be extended.</param>
        /// <param name="index">The index to be used.</param>
        public ColorRangeItem(CollectionColorRangeItems colorRangeCollection, int index) : base(colorRangeCollection.DomItem, IntPtr.Zero)
        {
            Initialize(colorRangeCollection, index);
        }

        /// <summary>
        /// Gets/sets the lower limit of the comparison.
        /// </summary>
        public string Min
        {
            get { return GetProperty("Min"); }
            set { SetProperty("Min", value); }
        }

        /// <summary>
        /// Gets/sets the upper limit of the comparison.
        /// </summary>
        public string Max
        {
            get { return GetProperty("Max"); }
            set { SetProperty("Max", value); }
        }

        /// <summary>
        ///	Gets/sets the filling style for the cell.
        /// </summary>
        public PropertyFillingWithBitmap Filling
        {
            get { return new PropertyFillingWithBitmap(GetObject("Filling")); }
        }
    }

    /// <summary>
    /// Represents a icon range condition.
    /// </summary>
    public class IconRangeItem : DomItem
    {
        internal IconRangeItem()
        {
        }

        internal IconRangeItem(DomItem item)
            : base(item)
        {
        }


        /// <exclude />
        protected void Initialize(CollectionIconRangeItems iconRangeCollection, int index)
        {
            DomItem item = iconRangeCollection.NewItem(index, "");
            this.domHandle = item.Handle;
            this.SetParentComponent(item.Parent);

            iconRangeCollection.Insert(index, this);
        }


        /// <summary>
        /// Adds a new IconRangeItem to the end of the given collection.
        /// </summary>
        /// <param name="iconRangeCollection">The collection to be extended.</param>
        public IconRangeItem(CollectionIconRangeItems iconRangeCollection) : base(iconRangeCollection.DomItem, IntPtr.Zero)
        {
            Initialize(iconRangeCollection, iconRangeCollection.Count);
        }

        
        /// <summary>
        /// Creates or retrieves a IconRangeItem at the specified index.
        /// </summary>
        /// <param name="iconRangeCollection">The collection to be extended.</param>
        /// <param name="index">The index to be used.</param>
        public IconRangeItem(CollectionIconRangeItems iconRangeCollection, int index) : base(iconRangeCollection.DomItem, IntPtr.Zero)
        {
            Initialize(iconRangeCollection, index);
        }

        /// <summary>
        /// Gets/sets the lower limit of the comparison.
        /// </summary>
        public string Min
        {
            get { return GetProperty("Min"); }
            set { SetProperty("Min", value); }
        }

        /// <summary>
        /// Gets/sets the upper limit of the comparison.
        /// </summary>
        public string Max
        {
            get { return GetProperty("Max"); }
            set { SetProperty("Max", value); }
        }

        /// <summary>
        ///	Gets/sets the index for the Iconset.
        /// </summary>
        public string Index
        {
            get { return GetProperty("Index"); }
            set { SetProperty("Index", value); }
        }
    }
}
