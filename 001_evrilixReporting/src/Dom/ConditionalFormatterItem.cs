namespace evrilix.Reporting.Dom
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// Represents a conditional formatter definition.
    /// </summary>
    public class ConditionalFormatterItem : DomItem
    {
        /// <exclude />
        [EditorBrowsable(EditorBrowsableState.Never)]
        public ConditionalFormatterItem()
        {
        }

        internal ConditionalFormatterItem(DomItem item)
            : base(item)
        {
        }


        /// <exclude />
        protected void Initialize(CollectionConditionalFormatterItems itemsCollection, int index)
        {
            DomItem item = itemsCollection.NewItem(index, "");
            this.domHandle = item.Handle;
            this.SetParentComponent(item.Parent);

            itemsCollection.Insert(index, this);
        }


        /// <summary>
        /// Adds a new ConditionalFormatterItem to the end of the given collection.
        /// </summary>
        /// <param name="itemsCollection">The collection to be extended.</param>
        public ConditionalFormatterItem(CollectionConditionalFormatterItems itemsCollection) : base(itemsCollection.DomItem, IntPtr.Zero)
        {
            Initialize(itemsCollection, itemsCollection.Count);
        }

        
        /// <summary>
        /// Creates or retrieves a ConditionalFormatterItem at the specified index.
        /// </summary>
        /// <param name="itemsCollection">The collection to be extended.</param>
        /// <param name="index">The index to be used.</param>
        public ConditionalFormatterItem(CollectionConditionalFormatterItems itemsCollection, int index) : base(itemsCollection.DomItem, IntPtr.Zero)
        {
            Initialize(itemsCollection, index);
        }

        /// <summary>
        /// Gets the modification details.
        /// </summary>
        public ConditionalFormatterModifiers Modifiers
        {
            get { return new ConditionalFormatterModifiers(GetObject("Modifiers")); }
        }

        /// <summary>
        /// Gets/sets whether the evaluation of further items stops after this ConditionalFormatterItem.
        /// </summary>
        public string StopIteration
        {
            get { return GetProperty("StopIteration"); }
            set { SetProperty("StopIteration", value); }
        }

        /// <summary>
        /// Gets/sets the boolean condition that determines whether this ConditionalFormatterItem is executed or not.
        /// </summary>
        /// <remarks>If the evaluation of the condition expression results in a True value, the settings defined in the current ConditionalFormatterModifiers are applied to the corresponding field.<para>Special case: Initially, the ListXXXXXXXXXXX.Condition property obtains an empty string that is processed as a True constant.</para></remarks>
        public string Condition
        {
            get { return GetProperty("Condition"); }
            set { SetProperty("Condition", value); }
        }
    }
}
