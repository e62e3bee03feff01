using System;
using System.Linq;
using System.IO;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Object for templates within project structure.
    /// </summary>
    public class Template : DomItem
    {

		internal Template(DomItem item) : base(item) { }

		protected void Initialize(CollectionTemplates templateCollection, int index)
		{
			DomItem handleItem = templateCollection.NewItem(index);

			domHandle = handleItem.Handle;

			SetParentComponent(handleItem.Parent);

			templateCollection.Insert(index, this);
		}

		/// <summary>
		/// Creates a new template and adds it to the collection.
		/// </summary>
		/// <param name="templateCollection">Collection of templates.</param>
		public Template(CollectionTemplates templateCollection) : base(templateCollection.DomItem, IntPtr.Zero)
		{
			Initialize(templateCollection, templateCollection.Count);
		}

		/// <summary>
		/// Creates a new template and adds it to the collection at a specific index.
		/// </summary>
		/// <param name="templateCollection">Collection of templates.</param>
		/// <param name="index">Index of the new template in the collection.</param>
		public Template(CollectionTemplates templateCollection, int index) : base(templateCollection.DomItem, IntPtr.Zero)
		{
			Initialize(templateCollection, index);
		}


		/// <summary>
		/// Gets the UUID of the template.
		/// </summary>
		/// <value>
		/// UUID of the template.
		/// </value>
		public string UUID
        {
            get { return GetProperty("UUID"); }
		}


        /// <summary>
        /// Gets or sets the file name of the template layer definitions file name.
        /// </summary>
        /// <value>
        /// File name of the template layer definitions file.
        /// </value>
		public string FileName
        {
            get { return GetProperty("FileName"); }
			set { SetProperty("FileName", value); }
		}


        /// <summary>
        /// Gets or sets the condition for the template.
        /// </summary>
        /// <value>
        /// Condition for the template.
        /// </value>
		public string Condition
		{
			get { return GetProperty("Condition"); }
			set { SetProperty("Condition", value); }
		}


        /// <summary>
        /// Gets or sets the text description of the template.
        /// </summary>
        /// <value>
        /// User defined description of the template.
        /// </value>
		public string Description
		{
			get { return GetProperty("Description"); }
			set { SetProperty("Description", value); }
		}


    }
}
