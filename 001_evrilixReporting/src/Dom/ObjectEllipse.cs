/*
 * Exposes an ellipse element of the report DOM under the type name "Ellipse". The circle flag,
 * picture export and link URL are string properties, while filling and frame come back as new
 * wrappers built from GetObject. Creation and insertion into an object collection are handled by
 * ObjectBase.
 */
namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.CodeDom;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;

    public class ObjectEllipse : ObjectBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectEllipse()
        {
        }

        /// <summary>
        /// Uses Count as the index, so the ellipse is added at the end of the collection.
        /// </summary>
        public ObjectEllipse(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        public ObjectEllipse(CollectionObjectBases objectCollection, int index) : base("Ellipse", objectCollection, index)
        {
        }

        /// <summary>
        /// Wraps an existing DomItem instead of creating one.
        /// </summary>
        internal ObjectEllipse(DomItem item) : base("Ellipse", item)
        {
        }

        public string Circle
        {
            get
            {
                return this.GetProperty("Circle");
            }
            set
            {
                this.SetProperty("Circle", value);
            }
        }

        /// <summary>
        /// This filling wrapper type supports bitmaps, matching the rectangle rather than the text
        /// object's plain PropertyFilling.
        /// </summary>
        public PropertyFillingWithBitmap Filling =>
            new PropertyFillingWithBitmap(base.GetObject("Filling"));

        public PropertyRectangleFrame Frame =>
            new PropertyRectangleFrame(base.GetObject("Frame"));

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
                // LinkUrl falls back to an empty string on read and ignores rejected writes, for
                // objects that do not support it.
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
