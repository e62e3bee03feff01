namespace evrilix.Reporting.Dom
{
    using System;

    /// <summary>
    /// Represents a drilldown link from a region to another report.
    /// </summary>
    public class DrillDownLinkBase : DomItem
    {
        /// <exclude />
        internal string DrillDownType
        {
            get { return GetProperty("DrillDownType"); }
            set { SetProperty("DrillDownType", value); }
        }

        /// <exclude />
        internal DrillDownLinkBase(DomItem item)
            : base(item)
        {
        }


        /// <summary>
        /// Adds a new DrillDownLink to the end of the given collection.
        /// </summary>
        /// <param name="drillDownLinkCollection">The collection to be extended.</param>
        /// <param name="objectType">The type of the drilldown.</param>
        public DrillDownLinkBase(CollectionDrillDownLinks drillDownLinkCollection, int objectType) : base(drillDownLinkCollection.DomItem, IntPtr.Zero)
        {
            Initialize(drillDownLinkCollection, objectType, drillDownLinkCollection.Count);
        }

        
        /// <summary>
        /// Creates or retrieves a DrillDownLink at the specified index.
        /// </summary>
        /// <param name="drillDownLinkCollection">The collection to be extended.</param>
        /// <param name="objectType">The type of the drilldown.</param>
        /// <param name="index">The index to be used.</param>
        public DrillDownLinkBase(CollectionDrillDownLinks drillDownLinkCollection, int objectType, int index) : base(drillDownLinkCollection.DomItem, IntPtr.Zero)
        {
            Initialize(drillDownLinkCollection, objectType, index);
        }


        /// <exclude />
        protected void Initialize(CollectionDrillDownLinks drillDownLinkCollection, int objectType, int index)
        {
            DomItem item = drillDownLinkCollection.NewItem(index, objectType.ToString());
            this.domHandle = item.Handle;
            this.SetParentComponent(item.Parent);

            drillDownLinkCollection.Insert(index, this);
        }

        /// <summary>
        ///	Gets/sets the text to be shown in the list's context menu for this drilldown link (default is the target project of the drilldown).
        /// </summary>
        public string MenuText
        {
            get { return GetProperty("MenuText"); }
            set { SetProperty("MenuText", value); }
        }

        /// <summary>
        ///	Gets/sets the target project (.lst file) of the drilldown link.
        /// </summary>
        public string ProjectFileName
        {
            get { return GetProperty("ProjectFileName"); }
            set { SetProperty("ProjectFileName", value); }
        }
    }

    /// <summary>
    /// Represents a drilldown link from a region to another report.
    /// </summary>
    public class DrillDownLink : DrillDownLinkBase
    {
        /// <exclude />
        internal DrillDownLink(DomItem item)
            : base(item)
        {
            this.SetProperty("DrillDownType", "0");
        }


        /// <summary>
        /// Adds a new DrillDownLink to the end of the given collection.
        /// </summary>
        /// <param name="drillDownLinkCollection">The collection to be extended.</param>
        public DrillDownLink(CollectionDrillDownLinks drillDownLinkCollection) : base(drillDownLinkCollection, 0)
        {
        }

        
        /// <summary>
        /// Creates or retrieves a DrillDownLink at the specified index.
        /// </summary>
        /// <param name="drillDownLinkCollection">The collection to be extended.</param>
        /// <param name="index">The index to be used.</param>
        public DrillDownLink(CollectionDrillDownLinks drillDownLinkCollection, int index) : base(drillDownLinkCollection, 0, index)
        {
        }

        /// <summary>
        ///	Gets/sets the name of the parent key field by which the parent and child tables are linked.
        /// </summary>
        public string ParentKeyField
        {
            get { return GetProperty("ParentKeyField"); }
            set { SetProperty("ParentKeyField", value); }
        }

        /// <summary>
        ///	Gets/sets the ID of the parent table for relink jumps. Empty string if jump is unlinked.
        /// </summary>
        public string ParentTableId
        {
            get { return GetProperty("ParentTableID"); }
            set { SetProperty("ParentTableID", value); }
        }
        

        /// <summary>
        ///	Gets/sets the ID of a relation defined in the table relation collection.
        /// </summary>
        /// <remarks>If the parent and child tables are linked with multiple fields in a CollectionTables collection, 
        /// an ID for an existing relation must be stated. If the relation ID is not stated (an empty string is given), the ListXXXXXXXXXXX.ParentKeyField 
        /// and ListXXXXXXXXXXX.ChildKeyField properties must be given.<para>Most common usage: Set this property to "*parent*" to make the drilldown 
        /// to the parent table object.</para></remarks>
        public string RelationId
        {
            get { return GetProperty("RelationID"); }
            set { SetProperty("RelationID", value); }
        }

        /// <summary>
        /// Gets/sets the name of the child key field by which the parent and child tables are linked.
        /// </summary>
        public string ChildKeyField
        {
            get { return GetProperty("ChildKeyField"); }
            set { SetProperty("ChildKeyField", value); }
        }

        /// <summary>
        ///	Gets/sets the ID of the child table for relink jumps.
        /// </summary>
        public string ChildTableId
        {
            get { return GetProperty("ChildTableID"); }
            set { SetProperty("ChildTableID", value); }
        }
    }

    /// <summary>
    ///	Represents a drilldown link from a region to another report.
    /// </summary>
    public class DrillDownLinkForParameterizedSubreport : DrillDownLinkBase
    {
        /// <exclude />
        internal DrillDownLinkForParameterizedSubreport(DomItem item)
            : base(item)
        {
            this.SetProperty("DrillDownType", "1");
        }

        /// <summary>
        /// Creates a new drilldown link to be added to the end of the given collection.
        /// </summary>
        /// <param name="drillDownLinkCollection">The collection to be extended.</param>
        public DrillDownLinkForParameterizedSubreport(CollectionDrillDownLinks drillDownLinkCollection) : base(drillDownLinkCollection, 1)
        {
        }

        
        /// <summary>
        /// Creates or retrieves a drilldown link at the specified index.
        /// </summary>
        /// <param name="drillDownLinkCollection">The collection to be extended.</param>
        /// <param name="index">The index to be used.</param>
        public DrillDownLinkForParameterizedSubreport(CollectionDrillDownLinks drillDownLinkCollection, int index) : base(drillDownLinkCollection, 1, index)
        {
        }
        
        /// <summary>
        ///	Gets/sets whether the output preview to be executed after the completion of this DrillDownLinkForParameterizedSubreport should show 
        ///	a ReportParameter preview pane.
        /// </summary>
        /// <remarks>Set this property to uppercase("True") or uppercase("False").</remarks>
        public bool ShowReportParameterPreviewPane
        {
            get { return GetProperty("ShowReportParameterPreviewPane") == "True"; }
            set
            {
                SetProperty("ShowReportParameterPreviewPane", value ? "True" : "False");
            }
        }

        /// <summary>
        ///	Gets/sets the SubReport description.
        /// </summary>
        public string SubReportDescription
        {
            get { return GetProperty("SubReportDescription"); }
            set { SetProperty("SubReportDescription", value); }
        }

        /// <summary>
        ///	Gets the CollectionDrillDownReportParameter object only contains DrillDownReportParameterListItem objects of a 
        ///	DrillDownLinkForParameterizedSubreport object, that is set to uppercase("LListXXXXXXXXXXXRREPORTPARAMETEXRLIST").
        /// </summary>
        public CollectionDrillDownReportParameter ReportParameterList
        {
            get
            {
                CollectionDrillDownReportParameter drillDownReports = new CollectionDrillDownReportParameter(GetObject("ReportParameterList"));
                drillDownReports.InitializeList();
                return drillDownReports;
            }
        }
    }
}
