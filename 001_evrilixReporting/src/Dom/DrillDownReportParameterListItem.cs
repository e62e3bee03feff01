namespace evrilix.Reporting.Dom
{
    using System;

    /// <summary>
    ///	Represents a report parameter for DrillDownLinkForParameterizedSubreport.
    /// </summary>
    public class DrillDownReportParameterListItem : DomItem
    {
        internal DrillDownReportParameterListItem(DomItem item)
            : base(item)
        {
        }

        /// <exclude />
        protected void Initialize(CollectionDrillDownReportParameter drillDownReportParameters, string name, string value, ReportParameterValueType type)
        {
            DomItem item = drillDownReportParameters.NewItem(0, name);
            this.domHandle = item.Handle;
            this.SetParentComponent(item.Parent);

            drillDownReportParameters.Insert(0, this);

            this.Value = value;
            this.ContentType = type;
        }


        internal DrillDownReportParameterListItem(CollectionDrillDownReportParameter drillDownReportParameters, string name, string value, ReportParameterValueType type)
            : base(drillDownReportParameters.DomItem, IntPtr.Zero)
        {
            Initialize(drillDownReportParameters, name, value, type);
        }

        /// <summary>
        ///	Gets the name of the report parameter to be passed inside the DrillDownLinkForParameterizedSubreport command.
        /// </summary>
        public string Name
        {
            get { return GetProperty("Name"); }
        }

        /// <summary>
        ///	Gets the value or formula of the report parameter to be passed inside the DrillDownLinkForParameterizedSubreport command.
        /// </summary>
        public string Value
        {
            get { return GetProperty("Value"); }
            private set { SetProperty("Value", value); }
        }

        /// <summary>
        ///	Gets the type of the value stored in the ListXXXXXXXXXXX.Value property.
        /// </summary>
        public ReportParameterValueType ContentType
        {
            get { return (ReportParameterValueType)Convert.ToInt32(GetProperty("ContentsType")); }
            private set { SetProperty("ContentsType", ((int)value).ToString("D")); }
        }

        /// <summary>
        ///	Gets whether this InReportParameterListItem can hold multiple values.
        /// </summary>
        public string AllowMultipleValues
        {
            get { return GetProperty("AllowMultipleValues"); }
        }
    }
}
