/*
 * Exposes a text element of the report DOM under the type name "Text", with string properties for
 * layout flags, direction, picture export and link URL, wrappers for filling and frame, and a
 * paragraph collection. The paragraph collection is the only state the class keeps itself: it is
 * built and initialised on first access and then reused. Every other property reads or writes the
 * DOM directly.
 */
namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.CodeDom;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;

    public class ObjectText : ObjectBase
    {
        /// <summary>
        /// Serves as the cache for Paragraphs and stays null until that property is first read.
        /// </summary>
        private CollectionParagraphs paragraphCollection;

        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectText()
        {
        }

        /// <summary>
        /// Appends by using Count as the index.
        /// </summary>
        public ObjectText(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        public ObjectText(CollectionObjectBases objectCollection, int index) : base("Text", objectCollection, index)
        {
        }

        internal ObjectText(DomItem item) : base("Text", item)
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

        public string BottomAligned
        {
            get
            {
                return this.GetProperty("BottomAligned");
            }
            set
            {
                this.SetProperty("BottomAligned", value);
            }
        }

        public CollectionParagraphs Paragraphs
        {
            get
            {
                // The collection is built from the "Paragraphs" sub-object and InitializeList runs
                // once; later reads return the same instance without calling InitializeList again.
                if (this.paragraphCollection == null)
                {
                    this.paragraphCollection = new CollectionParagraphs(base.GetObject("Paragraphs"));
                    this.paragraphCollection.InitializeList();
                }
                return this.paragraphCollection;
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

        /// <summary>
        /// This is a plain PropertyFilling, not the bitmap-capable wrapper used by ellipse and
        /// rectangle.
        /// </summary>
        public PropertyFilling Filling =>
            new PropertyFilling(base.GetObject("Filling"));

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
                // Returns an empty string when LinkUrl is unsupported, and the setter ignores the
                // same two exceptions.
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
