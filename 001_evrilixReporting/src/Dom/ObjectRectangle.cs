/*
 * Exposes a rectangle element of the report DOM under the type name "Rectangle". Rounding, picture
 * export and link URL are string properties, and filling, frame and shadow are fresh wrapper
 * objects built from GetObject on every read.
 */
namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.CodeDom;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;

    public class ObjectRectangle : ObjectBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectRectangle()
        {
        }

        /// <summary>
        /// Count is used as the insertion index, so the rectangle goes after the last object.
        /// </summary>
        public ObjectRectangle(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        public ObjectRectangle(CollectionObjectBases objectCollection, int index) : base("Rectangle", objectCollection, index)
        {
        }

        /// <summary>
        /// Wraps an existing DomItem rather than creating one in a collection.
        /// </summary>
        internal ObjectRectangle(DomItem item) : base("Rectangle", item)
        {
        }

        /// <summary>
        /// Rounding is passed through as text without parsing.
        /// </summary>
        public string Rounding
        {
            get
            {
                return this.GetProperty("Rounding");
            }
            set
            {
                this.SetProperty("Rounding", value);
            }
        }

        public PropertyFillingWithBitmap Filling =>
            new PropertyFillingWithBitmap(base.GetObject("Filling"));

        public PropertyRectangleFrame Frame =>
            new PropertyRectangleFrame(base.GetObject("Frame"));

        /// <summary>
        /// Each access constructs a new PropertyShadow; nothing is cached in this object.
        /// </summary>
        public PropertyShadow Shadow =>
            new PropertyShadow(base.GetObject("Shadow"));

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
                // LinkUrl reads fall back to an empty string, and writes are ignored when either
                // LL exception is raised, instead of failing the caller.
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
