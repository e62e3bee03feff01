namespace evrilix.Reporting.Dom
{
    using System;
    using System.ComponentModel;
    using System.Collections.Generic;

    /// <summary>
    /// Represents a report parameter definition.
    /// </summary>
    public class ReportParameter : DomItem, IEquatable<ReportParameter>
    {
        /// <exclude />
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal ReportParameter()
        {
        }

        internal ReportParameter(DomItem item)
            : base(item)
        {
        }


        /// <exclude />
        protected void Initialize(CollectionReportParameters reportParametersCollection, int index)
        {
            DomItem item = reportParametersCollection.NewItem(index, "");
            this.domHandle = item.Handle;
            this.SetParentComponent(item.Parent);
            reportParametersCollection.Insert(index, this);
        }


        /// <summary>
        /// Adds a new ReportParameter to the end of the given collection.
        /// </summary>
        /// <param name="reportParametersCollection">The collection to be extended.</param>
        public ReportParameter(CollectionReportParameters reportParametersCollection) : base(reportParametersCollection.DomItem, IntPtr.Zero)
        {
            Initialize(reportParametersCollection, reportParametersCollection.Count);
        }

        
        /// <summary>
        /// Creates or retrieves a ReportParameter at the specified index.
        /// </summary>
        /// <param name="reportParametersCollection">The collection to be extended.</param>
        /// <param name="index">The index to be used.</param>
        public ReportParameter(CollectionReportParameters reportParametersCollection, int index) : base(reportParametersCollection.DomItem, IntPtr.Zero)
        {
            Initialize(reportParametersCollection, index);
        }

        /// <summary>
        ///	Gets/sets whether the user should be allowed to select an empty value.
        ///	<para>Possible values: Yes, No. Default: Yes.</para>
        /// </summary>
        public string AllowBlank
        {
            get { return GetProperty("AllowBlank"); }
            set { SetProperty("AllowBlank", value); }
        }

        /// <summary>
        ///	Gets/sets whether the user should be allowed to select multiple values.
        ///	<para>Possible values: Yes, No. Default: No.</para>
        /// </summary>
        public string AllowMultipleValues
        {
            get { return GetProperty("AllowMultipleValues"); }
            set { SetProperty("AllowMultipleValues", value); }
        }

        /// <summary>
        ///	Gets/sets whether the value should be replaced with null if omitted when ReportParameter.ControlType is set to uppercase("LlDomControlTypeCombo").
        ///	<para>Possible values: Yes, No, Auto. Default: Auto.</para>
        /// </summary>
        /// <remarks>If this parameter is set to "Auto": if a value has been selected, it is presented to the data source. If no value has been selected, null is passed.</remarks>
        public string AllowNull
        {
            get { return GetProperty("AllowNULL"); }
            set { SetProperty("AllowNULL", value); }
        }

        /// <summary>
        ///	Gets/sets the PropertyDefaultValues for this ReportParameter that defines the values that can be chosen.
        /// </summary>
        public PropertyDefaultValues DefaultValues
        {
            get { return new PropertyDefaultValues(GetObject("DefaultValues")); }
        }

        /// <summary>
        ///	Gets/sets a string for identifying this object independently from the position in the collection.
        /// </summary>
        public string Id
        {
            get { return GetProperty("ID"); }
            [Browsable(false)]
            [EditorBrowsable(EditorBrowsableState.Never)]
            set { SetProperty("ID", value); }
        }

        /// <summary>
        ///	Gets/sets the placeholder being used in a datasource for formula parsing.
        /// </summary>
        public string Identifier
        {
            get { return GetProperty("Identifier"); }
            set { SetProperty("Identifier", value); }
        }

        /// <summary>
        ///	Gets/sets the ID for a parent ReportParameter in the same CollectionReportParameters for nested ReportParameter chains.
        /// </summary>
        public string ParentId
        {
            get { return GetProperty("ParentID"); }
            set { SetProperty("ParentID", value); }
        }

        /// <summary>
        ///	Gets/sets the prompt for the parameter input dialog box.
        /// </summary>
        public string Prompt
        {
            get { return GetProperty("Prompt"); }
            set { SetProperty("Prompt", value); }
        }

        /// <summary>
        ///	Gets/sets the Tag property of a ReportParameter object may contain any information
        ///	<para>which is not known to the List &amp; Label Component. This property is not used
        ///	by List &amp; Label and has been created for supporting programming tasks.</para>
        /// </summary>
        public string Tag
        {
            get { return GetProperty("Tag"); }
            set { SetProperty("Tag", value); }
        }

        /// <summary>
        ///	Gets/sets the source on which this object is based.
        /// </summary>
        public PropertySource Source
        {
            get { return new PropertySource(GetObject("Source")); }
        }

        /// <summary>
        ///	Gets/sets the tooltip for the input field.
        /// </summary>
        public string Tooltip
        {
            get { return GetProperty("Tooltip"); }
            set { SetProperty("Tooltip", value); }
        }

        /// <summary>
        ///	Gets/sets the control type for the input field.
        /// </summary>
        public LlDomControlType ControlType
        {
            get { return (LlDomControlType)Convert.ToInt32(GetProperty("ControlType")); }
            set { SetProperty("ControlType", Convert.ToInt32(value).ToString()); }
        }

        /// <summary>
        ///	Gets/sets a boolean expression that determines whether this ReportParameter should be visible.
        /// </summary>
        public string Visible
        {
            get { return GetProperty("Visible"); }
            set { SetProperty("Visible", value); }
        }

        /// <summary>
        ///	Gets the previously selected values for this ReportParameter.
        /// </summary>
        public object CurrentContentsAsObject
        {
            get
            {
                return LlCore.GetVariantFromProfContents(GetProperty("CurrentContents"));
            }
            set
            {
                SetProperty("CurrentContents", LlCore.GetProfContentsFromVariant(value));
            }
        }

        /// <summary>
        ///	Gets the previously selected values for this ReportParameter.
        /// </summary>
        public string CurrentContents
        {
            get
            {
                return this.CurrentContentsAsObject == null ? null : this.CurrentContentsAsObject.ToString();
            }
            set
            {
                SetProperty("CurrentContents", value);
            }
        }

        /// <summary>
        /// Copies the properties of another ReportParameter into this one.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
        {
            // no auto-correction since it will fail with value verification
            GetParentComponent().Core.LlSetOption(LlOption.NoAutoPropertyCorrection, 1);

            try
            {
                if (Helper.ObjectsAreOfEqualType(this, source) == false)
                    throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

                var reportParameter = source as ReportParameter;
                this.Id = reportParameter.Id;
                base.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
            }
            finally
            {
                GetParentComponent().Core.LlSetOption(LlOption.NoAutoPropertyCorrection, 0);
            }
        }

        /// <summary>
        /// Indicates whether the current ReportParameter is equal to another ReportParameter
        /// </summary>
        /// <param name="other">ReportParameter to compare with</param>
        /// <returns>True if this ReportParameter is equal to another one</returns>
        public bool Equals(ReportParameter other)
        {
            if (other == null)
                return false;

            if (this.AllowBlank != other.AllowBlank)
                return false;

            if (this.AllowMultipleValues != other.AllowMultipleValues)
                return false;

            if (this.AllowNull != other.AllowNull)
                return false;

            if (this.ControlType != other.ControlType)
                return false;

            if (this.ParentId != other.ParentId)
                return false;

            if (this.Visible != other.Visible)
                return false;

            return true;
        }

        /// <summary>
        /// Indicates whether the current ReportParameter is equal to another ReportParameter
        /// </summary>
        /// <param name="obj">A object to compare to this ReportParameter</param>
        /// <returns>True if this ReportParameter is equal to another one</returns>
        public override bool Equals(Object obj)
        {
            return Equals(obj as ReportParameter);
        }

        /// <summary>
        /// Serves as a hash function for the ReportParameter object.
        /// </summary>
        /// <returns>A hash code for the current ReportParameter.</returns>
        public override int GetHashCode()
        {
            int hashCode = -598856162;
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.AllowBlank);
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.AllowMultipleValues);
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.AllowNull);
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.ParentId);
            hashCode = hashCode * -1521134295 + this.ControlType.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.Visible);
            return hashCode;
        }
    }
}
