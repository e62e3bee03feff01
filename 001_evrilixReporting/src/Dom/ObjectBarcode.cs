/*
 * Exposes a barcode element of the report DOM as typed .NET properties. Plain settings are read
 * and written as strings through GetProperty and SetProperty under fixed property names. Nested
 * settings such as font, frame and source come back as fresh wrapper objects built from GetObject.
 * Creation and insertion into a collection are inherited from ObjectBase under the type name
 * "Barcode".
 */
namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.CodeDom;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;

    public class ObjectBarcode : ObjectBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectBarcode()
        {
        }

        /// <summary>
        /// Appends the new barcode: passing Count as the index places it after the last existing
        /// object, e.g. index 3 in a collection of three.
        /// </summary>
        public ObjectBarcode(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        public ObjectBarcode(CollectionObjectBases objectCollection, int index) : base("Barcode", objectCollection, index)
        {
        }

        /// <summary>
        /// Builds the wrapper from an existing DomItem instead of creating a new item in a
        /// collection.
        /// </summary>
        internal ObjectBarcode(DomItem item) : base("Barcode", item)
        {
        }

        public string BarRatio
        {
            get
            {
                return this.GetProperty("BarRatio");
            }
            set
            {
                this.SetProperty("BarRatio", value);
            }
        }

        public string BarColor
        {
            get
            {
                return this.GetProperty("BarColor");
            }
            set
            {
                this.SetProperty("BarColor", value);
            }
        }

        /// <summary>
        /// Each read constructs a new PropertyFixedBarOptions from GetObject, so repeated reads
        /// return distinct instances.
        /// </summary>
        public PropertyFixedBarOptions FixedBarOptions =>
            new PropertyFixedBarOptions(base.GetObject("FixedBarOptions"));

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

        public PropertyFontExt Font =>
            new PropertyFontExt(base.GetObject("Font"));

        public PropertyFrame Frame =>
            new PropertyFrame(base.GetObject("Frame"));

        public PropertyBarcodeSource Source
        {
            get
            {
                // If the barcode has no Source property, the getter returns null instead of
                // letting LL_UnknownProperty_Exception through; otherwise the wrapper passes
                // through Helper.SafeBarcodeSourceCast before it is returned.
                try
                {
                    return Helper.SafeBarcodeSourceCast(new PropertyBarcodeSource(base.GetObject("Source")));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
            // Only assembly code can replace the Source sub-object, and it is swapped as a whole
            // via ReplaceObject rather than edited property by property.
            internal set
            {
                this.ReplaceObject("Source", value);
            }
        }

        public PropertyMatchDevicePixel MatchDevicePixel =>
            new PropertyMatchDevicePixel(base.GetObject("MatchDevicePixel"));

        public string UseDefSize
        {
            get
            {
                return this.GetProperty("UseDefSize");
            }
            set
            {
                this.SetProperty("UseDefSize", value);
            }
        }

        public string WithText
        {
            get
            {
                return this.GetProperty("WithText");
            }
            set
            {
                this.SetProperty("WithText", value);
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

        public string LinkUrl
        {
            get
            {
                // A missing or disallowed LinkUrl reads as an empty string rather than throwing.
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
                // Writes are silently dropped when the object rejects LinkUrl with either LL
                // exception, so callers get no signal that the value was not stored.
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
