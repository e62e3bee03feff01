/*
 * Exposes a formatted-text element of the report DOM under the type name "RTFText", with string
 * properties for page breaks, direction and picture export and wrappers for frame and source. It
 * can also link its source to another RTF object by copying that object's UUID into a write-only
 * SourceLinkUUID property.
 */
namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.CodeDom;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;

    public class ObjectRtf : ObjectBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectRtf()
        {
        }

        public ObjectRtf(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        public ObjectRtf(CollectionObjectBases objectCollection, int index) : base("RTFText", objectCollection, index)
        {
        }

        internal ObjectRtf(DomItem item) : base("RTFText", item)
        {
        }

        public string AllowPageBreak
        {
            get
            {
                return this.GetProperty("AllowPageBreak");
            }
            set
            {
                this.SetProperty("AllowPageBreak", value);
            }
        }

        public string Direction
        {
            get
            {
                return this.GetProperty("Direction");
            }
            set
            {
                this.SetProperty("Direction", value);
            }
        }

        public string ExportAsPicture
        {
            get
            {
                return this.GetProperty("ExportAsPicture");
            }
            set
            {
                this.SetProperty("ExportAsPicture", value);
            }
        }

        public PropertyFrame Frame =>
            new PropertyFrame(base.GetObject("Frame"));

        public PropertyRtfSource Source =>
            new PropertyRtfSource(base.GetObject("Source"));

        /// <summary>
        /// This property is write-only: it is set only through SourceLinkTo and SourceUnlink and
        /// cannot be read back through this class.
        /// </summary>
        internal string SourceLinkUUID
        {
            set
            {
                this.SetProperty("SourceLinkUUID", value);
            }
        }

        /// <summary>
        /// Copies the parent's current UUID; only another ObjectRtf is accepted as the parent.
        /// </summary>
        public void SourceLinkTo(ObjectRtf parentObject)
        {
            this.SourceLinkUUID = parentObject.UUID;
        }

        /// <summary>
        /// Writes an empty string, the value that marks no source link.
        /// </summary>
        public void SourceUnlink()
        {
            this.SourceLinkUUID = string.Empty;
        }
    }
}
