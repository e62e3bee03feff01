/*
 * Exposes a line element of the report DOM under the type name "Line". It maps color, direction,
 * line type, width, picture export and link URL to string-valued DOM properties of the same names,
 * and it returns the frame as a new wrapper on each read. Objects are created through ObjectBase,
 * which appends them to a collection, inserts them into one, or wraps them from an existing
 * DomItem.
 */
namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.CodeDom;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;

    public class ObjectLine : ObjectBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectLine()
        {
        }

        /// <summary>
        /// Appends by passing the current Count as the index; with an empty collection that index
        /// is 0.
        /// </summary>
        public ObjectLine(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        /// <summary>
        /// Inserts at the given index, which ObjectBase uses both for the new DOM item and for the
        /// wrapper's slot in the collection.
        /// </summary>
        public ObjectLine(CollectionObjectBases objectCollection, int index) : base("Line", objectCollection, index)
        {
        }

        internal ObjectLine(DomItem item) : base("Line", item)
        {
        }

        public string Color
        {
            get
            {
                return this.GetProperty("Color");
            }
            set
            {
                this.SetProperty("Color", value);
            }
        }

        public string LineDirection
        {
            get
            {
                return this.GetProperty("LineDirection");
            }
            set
            {
                this.SetProperty("LineDirection", value);
            }
        }

        public string LineType
        {
            get
            {
                return this.GetProperty("LineType");
            }
            set
            {
                this.SetProperty("LineType", value);
            }
        }

        /// <summary>
        /// Width is stored as text; no number parsing or range check happens in this class.
        /// </summary>
        public string Width
        {
            get
            {
                return this.GetProperty("Width");
            }
            set
            {
                this.SetProperty("Width", value);
            }
        }

        public PropertyFrame Frame =>
            new PropertyFrame(base.GetObject("Frame"));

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

        public string LinkUrl
        {
            get
            {
                // Reads give an empty string and writes are dropped when LinkUrl is rejected with
                // either LL exception.
                try
                {
                    return this.GetProperty("LinkUrl");
                }
                catch (LL_InvalidOperation_Exception)
                {
                    return string.Empty;
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    this.SetProperty("LinkUrl", value);
                }
                catch (LL_InvalidOperation_Exception)
                {
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }
}
