/*
 * Exposes a drawing element of the report DOM under the type name "Drawing". Its frame and source
 * are returned as new wrapper objects on each read, and its picture-export flag and link URL are
 * stored as strings.
 */
namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.CodeDom;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;

    public class ObjectDrawing : ObjectBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectDrawing()
        {
        }

        /// <summary>
        /// Passing Count appends the drawing after the last object in the collection.
        /// </summary>
        public ObjectDrawing(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        public ObjectDrawing(CollectionObjectBases objectCollection, int index) : base("Drawing", objectCollection, index)
        {
        }

        internal ObjectDrawing(DomItem item) : base("Drawing", item)
        {
        }

        public PropertyFrame Frame =>
            new PropertyFrame(base.GetObject("Frame"));

        /// <summary>
        /// Each read builds a new PropertyDrawingContents from the "Source" sub-object; unlike the
        /// barcode source, a missing property is not caught here.
        /// </summary>
        public PropertyDrawingContents Source =>
            new PropertyDrawingContents(base.GetObject("Source"));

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
                // Unsupported LinkUrl reads give an empty string, and writes rejected by either LL
                // exception are ignored.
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
