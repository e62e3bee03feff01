using System;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Reflection;
using System.Text;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

#pragma warning disable 1591 // disable "Missing XML comment for publicly visible type or member"

namespace evrilix.Reporting
{
    /// <summary>
    /// The class <see cref="ElementBaseCollection"/> is the abstract base for the <see cref="FieldCollection"/>, <see cref="VariableCollection"/> and
    /// <see cref="ChartFieldCollection"/> classes.
    /// </summary>
	public abstract class ElementBaseCollection : IDictionary, IDisposable
	{
        #region Constructor/Destructor

        internal ElementBaseCollection(ListLabel ll)
		{
			m_LL = ll;
		}

        private static readonly object _lockForTempFileHelper = new object();
        private static readonly object _lockForGdiObjects = new object();

        void GdiObjectRemoving(object sender, ItemRemovingEventArgs<IntPtr> e)
        {
            DeleteGDIObject(e.Item);

            if (BitmapCaching)
            {
                // This is not very fast and I know it: worst case O(n). But the count of GDI objects should
                // normally be very small because they are removed (sometimes delayed) when the generationed
                // limit is reached. And we cannot simply remove the hash if the rendering is already done...
                foreach (var key in _bitmapCache.Keys)
                {
                    if (_bitmapCache[key] == e.Item)
                    {
                        _bitmapCache.Remove(key);
                        break;
                    }
                }
            }
         }

        void TempFileRemoving(object sender, ItemRemovingEventArgs<string> e)
        {
            try
            {
                File.Delete(e.Item);
            }
            catch (IOException)
            {
                UtilHelper.UtilTempFileMgrAdd(e.Item); // old but should not happen anyway
            }
        }

        #region IDisposable Member

        /// <summary>
        /// Releases the resources used by the object.
        /// </summary>
        public void Dispose()
		{
            Dispose(true);
            GC.SuppressFinalize(this);
		}

        // Finalise() is the destructor implementation.
        // If the user doesn't explicitly dispose the collection, the
        // destructor should.
        // Dispose() may get called multiple times so we
        // use a boolean to determine whether we have already been
        // here.
        ~ElementBaseCollection()
        {
            Dispose(false);
        }

		protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                // If disposing equals true, dispose all managed 
                // and unmanaged resources.
                if (disposing)
                {
                    m_Values = null;

                    if (_gdiObjects != null)
                    {
                        ClearGdiObjects(true);
                        _gdiObjects = null;
                    }

                    if (_tempFiles != null)
                    {
                        ClearTempFiles(true);
                        _tempFiles = null;
                    }
                }
            }
            disposed = true;
        }

        internal void ClearGdiObjects(bool alsoFromDesigner)
        {
            lock (_lockForGdiObjects)
            {
                var removable = new List<IntPtr>();

                foreach (var objectItem in _gdiObjects.Keys)
                {
                    // a) Remove all the GDI objects from the output and the designer
                    // b) Remove only GDI objects from output, but not from the designer (because they are in use)
                    if ((alsoFromDesigner || objectItem != IntPtr.Zero))
                    {
                        _gdiObjects[objectItem].Dispose();
                        removable.Add(objectItem);
                    }
                }

                foreach (var objectItem in removable)
                {
                    _gdiObjects.Remove(objectItem);
                }
            }
        }

        internal void ClearTempFiles(bool alsoFromDesigner)
        {
            lock (_lockForTempFileHelper)
            {
                var removable = new List<IntPtr>();

                foreach (var tempFileObjectItem in _tempFiles.Keys)
                {
                    if (alsoFromDesigner || tempFileObjectItem != IntPtr.Zero)
                    {
                        _tempFiles[tempFileObjectItem].Dispose();
                        removable.Add(tempFileObjectItem);
                    }
                }

                foreach (var tempFileObjectItem in removable)
                {
                    _tempFiles.Remove(tempFileObjectItem);
                }
            }
        }

        #endregion

		#endregion Constructor/Destructor

		#region Methods
		/// <summary>
        /// Removes all items from the collection.
        /// </summary>
        public virtual void Clear()
        {
            m_Values.Clear();
            ClearGdiObjects(true);
            ClearTempFiles(true);
        }
        
        #endregion Methods
		
		#region Properties
		/// <summary>
		/// Gets the number of elements contained in the string by string collection.
		/// </summary>
		public int Count
		{
			get 
			{
				return m_Values.Count;
			}
		}

        /// <summary>
        /// Gets an <see cref="ICollection"/> containing the keys in the collection.
        /// </summary>
        public ICollection Keys
        {
            get
            {
                return m_Values.Keys;
            }
        }

        bool ICollection.IsSynchronized
        {
            get
            {
                return false;
            }
        }

        int ICollection.Count
        {
            get
            {
                return m_Values.Count;
            }
        }

        object ICollection.SyncRoot
        {
            get
            {
                return null;
            }
        }

        void ICollection.CopyTo(Array array, int index)
        {
            throw new NotSupportedException("Property Values is not supported");
        }

        /// <summary>
        /// Determines whether the collection contains an element with the specified name.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <returns>if the collection contains an element with the specified cultureName; otherwise, false.</returns>
        public bool Contains(string name)
        {
            return m_Values.Contains(name);
        }

        /// <summary>
        /// Calls <see cref="Add(string,object)" />. Do never use this property!
        /// </summary>
        public object this[string name]
        {
            set
            {
                Add(name, value);
            }
            get
            {
                return m_Values[name];
            }        
        }
        #endregion Properties
		
		#region IDictionary-Members

        ICollection IDictionary.Keys
        {
            get
            {
                return m_Values.Keys;
            }
        }
		
		bool IDictionary.IsFixedSize
		{
			get
			{
				return false;
			}
		}
		
		bool IDictionary.IsReadOnly
		{	
			get
			{
				return false;
			}
		}
		
        ICollection IDictionary.Values
        {
            get 
			{
                throw new NotSupportedException("Property Values is not supported");
            }
        }
        
        object IDictionary.this[object name]
        {
            get
            {
                return m_Values[name.ToString()];
            }
            set
            {
                Add(name.ToString(), value);
            }
        }

        void IDictionary.Add(object name, object value)
        {
            Add(name.ToString(), value);
        }

        bool IDictionary.Contains(object name)
        {
            return Contains(name.ToString());;
        }

        void IDictionary.Remove(object name)
        {
            throw new NotSupportedException("Property Values is not supported");
        }

		#endregion IDictionary-Members
		
		#region IEnumerable-Members

        IDictionaryEnumerator IDictionary.GetEnumerator()
		{
			return GetEnumerator();
		}
		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}

		#endregion IEnumerable-Members

        #region Own/extended methods

        #region Add element methods

        private void AddToCollection(string name, object value)
        {
            bool variableHandled = false;
            if (this is FieldCollection && m_LL.AutoMasterMode == LlAutoMasterMode.AsVariables && name.StartsWith(m_LL.DataMember + "."))
            {
                // In "To variable" mode, continuously store the DATAFIELDS in LL variables, so it is available in
                // EndRecord: see ListLabel.ProcessPrintingVariables
                m_LL.Variables.m_Values[name] = value;
                variableHandled = true;
            }

            if (!variableHandled)
                m_Values[name] = value;
        }

        protected void AddElement(string name, string value)
        {
			if(value == null)
			{
				value = "(NULL)";
			}
            AddToCollection(name, value);

            DefineElement(name, value);
        }

        protected abstract void DefineElement(string name, string value);

        protected void AddElement(string name, string value, LlFieldType fieldType)
        {
            if (value == null)
            {
                value = "(NULL)";
            }
            AddToCollection(name, value);

            DefineElement(name, value, fieldType);
        }

        protected abstract void DefineElement(string name, string value, LlFieldType fieldType);

        protected void AddElement(string name, IntPtr value, LlFieldType fieldType)
        {
            AddToCollection(name, value);
            DefineElement(name, value, fieldType);
        }

        protected abstract void DefineElement(string name, IntPtr value, LlFieldType fieldType);

        /// <summary>
        /// Add a string value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The string value.</param>
        public virtual void Add(string name, string value)
        {
            AddElement(name, value);
		}

        /// <summary>
        /// Add a char array value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The string value.</param>
        public virtual void Add(string name, char[] value)
        {
            AddElement(name, new string(value));
        }

        /// <summary>
        /// Add a StringBuilder value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The string value.</param>
        public virtual void Add(string name, StringBuilder value)
        {
            AddElement(name, value.ToString());
        }

        /// <summary>
        /// Add a short value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The short value.</param>
        public virtual void Add(string name, short value)
        {
            AddElement(name, value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric_Integer);
        }

        /// <summary>
        /// Add an int value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The int value.</param>
        public virtual void Add(string name, int value)
        {
            AddElement(name, value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric_Integer);
        }

        /// <summary>
        /// Add a long value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The long value.</param>
        public virtual void Add(string name, long value)
        {
            AddElement(name, value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric_Integer);
        }

        /// <summary>
        /// Add a float value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The float value.</param>
        public virtual void Add(string name, float value)
        {
            AddElement(name, value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric);
        }

        /// <summary>
        /// Add a double value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The double value.</param>
        public virtual void Add(string name, double value)
        {
            AddElement(name, value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric);
        }

        /// <summary>
        /// Add a byte value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The byte value.</param>
        public virtual void Add(string name, byte value)
        {
            AddElement(name, value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric_Integer);
        }

        /// <summary>
        /// Add a decimal value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The decimal value.</param>
        public virtual void Add(string name, decimal value)
        {
            AddElement(name, value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric);
        }

        /// <summary>
        /// Add a bool value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The bool value.</param>
        public virtual void Add(string name, bool value)
        {
            AddElement(name, (value ? "1" : "0"), LlFieldType.Boolean);
        }

        /// <summary>
        /// Add a DateTime value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The DateTime value.</param>
        public virtual void Add(string name, DateTime value)
        {
            AddElement(name, JulianDate.ConvertToJulianDate(value).ToString(CultureInfo.InvariantCulture), LlFieldType.Date);
        }

        /// <summary>
        /// Add a TimeSpan value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The TimeSpan value.</param>
        public virtual void Add(string name, TimeSpan value)
        {
            AddElement(name, (value.Days + (value.Hours / 24.0) + (value.Minutes / 24.0 / 60.0) + (value.Seconds / 24.0 / 60.0 / 60.0) + (value.Milliseconds / 24.0 / 60.0 / 60.0 / 1000.0)).ToString(CultureInfo.InvariantCulture), LlFieldType.Date);
        }

        /// <summary>
        /// This property is used internally for supporting designer bitmap preview on picture fields
        /// </summary>
        internal bool BitmapCaching { get; set; }

        /// <summary>
        /// Add a Bitmap value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The Bitmap value.</param>
        public virtual void Add(string name, Bitmap value)
        {
            if (value != null)
            {
                IntPtr hBitmap = IntPtr.Zero;

                if (BitmapCaching)
                {
                    var hashCode = value.GetHashCode();
                    if (!_bitmapCache.TryGetValue(hashCode, out hBitmap))
                    {
                        hBitmap = value.GetHbitmap();
                        AddGDIObject(name, hBitmap);
                        _bitmapCache.Add(hashCode, hBitmap);
                    }
                }
                else
                {
                    hBitmap = value.GetHbitmap();
                    AddGDIObject(name, hBitmap);
                }

                AddElement(name, hBitmap, LlFieldType.Drawing_hBitmap);
            }
            else
            {
                AddElement(name, IntPtr.Zero, LlFieldType.Drawing_hBitmap);
            }
        }

        // cache for bitmaps. key=hashcode of bitmap; value=hBitmap
        private Dictionary<int, IntPtr> _bitmapCache = new Dictionary<int, IntPtr>();

        /// <summary>
        /// Add an Icon value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The Icon value.</param>
        public virtual void Add(string name, Icon value)
        {
            Add(name, (value != null) ? value.ToBitmap() : null);
        }

        /// <summary>
        /// Add a Metafile value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The Metafile value.</param>
        public virtual void Add(string name, Metafile value)
        {
            LlFieldType fieldType = LlFieldType.Drawing_hEMeta;
            if (value != null)
            {
                if (value.RawFormat.Equals(ImageFormat.Wmf))
                {
                    fieldType = LlFieldType.Drawing_hMeta;
                }

                IntPtr hEnhMetafile = value.GetHenhmetafile();
                AddGDIObject(name, hEnhMetafile);
                AddElement(name, hEnhMetafile, fieldType);
            }
            else
            {
                AddGDIObject(name, IntPtr.Zero);
                AddElement(name, IntPtr.Zero, fieldType);
            }
        }

        /// <summary>
        /// Add an Image value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The Image value.</param>
        public virtual void Add(string name, Image value)
        {
            Add(name, (value != null) ? new Bitmap(value) : null);
        }

        /// <summary>
        /// Add a barcode defined by the <see cref="LlBarcode"/> structure. 
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">A structure <see cref="LlBarcode"/> which defines the bardcode value and type.</param>
        public virtual void Add(string name, LlBarcode value)
        {
            LlFieldType fieldType = (LlFieldType)((int)value.BarcodeType | (int)value.Textmode);
            AddElement(name, value.Content, fieldType);
        }

        /// <summary>
        /// Add an object value to the collection. We are trying to treat the object as one of various
        /// standard types.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The object which could either be a string, short, int, long, float, double, decimal, bool, DateTime</param>
        /// <remarks>If the specified object is not one of the types known so far, this method simply adds the <see cref="Object.ToString()"/> version of the object.</remarks>
        public virtual void Add(string name, object value)
        {
            if (this is VariableCollection)
            {
                if (!m_LL.Core.LlPrintIsVariableUsed(name))
                {
                    return;
                }
            }
            else if (this is FieldCollection)
            {
                if (!m_LL.Core.LlPrintIsFieldUsed(name))
                {
                    return;
                }
            }
            else if (this is ChartFieldCollection)
            {
                if (!m_LL.Core.LlPrintIsChartFieldUsed(name))
                {
                    return;
                }
            }

            if (value == DBNull.Value || value == null)
            {
                Add(name, "(NULL)");
                return;
            }

            if (value is string)
            {
                Add(name, value.ToString());
            }
            else if (value is short)
            {
                Add(name, (short)value);
            }
            else if (value is sbyte)
            {
                Add(name, (short)(sbyte)value);
            }
            else if (value is int)
            {
                Add(name, (int)value);
            }
            else if (value is short)
            {
                Add(name, (short)value);
            }
            else if (value is int)
            {
                Add(name, (int)value);
            }
            else if (value is long)
            {
                Add(name, (long)value);
            }
            else if (value is uint)
            {
                Add(name, (long)(uint)value);

            }
            else if (value is ushort)
            {
                Add(name, (int)(ushort)value);
            }
            else if (value is uint)
            {
                Add(name, (long)(uint)value);
            }
            else if (value is ulong)
            {
                Add(name, value.ToString(), LlFieldType.Numeric_Integer);
            }
            else if (value is long)
            {
                Add(name, (long)value);
            }
            else if (value is float)
            {
                Add(name, (float)value);
            }
            else if (value is double)
            {
                Add(name, (double)value);
            }
            else if (value is decimal)
            {
                Add(name, (decimal)value);
            }
            else if (value is byte)
            {
                Add(name, (byte)value);
            }
            else if (value is bool)
            {
                Add(name, (bool)value);
            }
            else if (value is DateTime)
            {
                Add(name, (DateTime)value);
            }
            else if (value is DateTimeOffset)
            {
                Add(name, ((DateTimeOffset)value).LocalDateTime);
            }
            else if (value is TimeSpan)
            {
                Add(name, (TimeSpan)value);
            }
            else if (value is Bitmap)
            {
                Add(name, (Bitmap)value);
            }
            else if (value is Icon)
            {
                Add(name, (Icon)value);
            }
            else if (value is Metafile)
            {
                Add(name, (Metafile)value);
            }
            else if (value is LlBarcode)
            {
                Add(name, (LlBarcode)value);
            }
            else if (value is byte[])
            {
                // picture stream or a metafile from the designer (MFC piclib)
                using (var ms = new MemoryStream())
                {
                    byte[] contentBytes = value as byte[];

                    // header record with info (at offset 78)
                    // see http://www.freepascal.org/docs-html/rtl/objpas/olectrls/clibrary.html
                    if (contentBytes.GetUpperBound(0) >= (78 + 1) && contentBytes[78] == 'B' && contentBytes[78 + 1] == 'M')
                    {
                        try
                        {
                            // picture stream
                            byte[] pictureWithoutHeader = new byte[contentBytes.Length - 78];
                            Array.Copy(contentBytes, /*sourceIndex=*/78, pictureWithoutHeader, /*destinationIndex=*/0, contentBytes.Length - 78);
                            string fileExtension = PictureHelper.TryGetExtension(pictureWithoutHeader);
                            if (fileExtension != null)
                            {
                                // special form: write to a temporary file an provide that to LL
                                // JPEG => LL would not recognize the clib format
                                string tempFilename = LlCore.LlGetTempFileName("picstream", fileExtension, 0);
                                AddTempFile(name, tempFilename);
                                File.WriteAllBytes(tempFilename, pictureWithoutHeader);
                                Add(name, tempFilename, LlFieldType.Drawing);
                            }
                            else
                            {
                                // normal form: LL can recognize the original format
                                ms.Write(contentBytes, 78, contentBytes.Length - 78);
                                Image image = Image.FromStream(ms, true);
                                // Fix #12041 Bug in Picture.SetImage
                                Bitmap bmp = new Bitmap(image);
                                bmp.SetResolution(image.HorizontalResolution, image.VerticalResolution);
                                Add(name, bmp);
                            }
                            return;
                        }
                        catch (ArgumentException)
                        {

                        }
                    }

                    // either a picture or text field
                    try
                    {
                        // normal form: LL can recognize the original format
                        // try to load as picture
                        string fileExtension = PictureHelper.TryGetExtension(contentBytes);
                        if (fileExtension != null)
                        {
                            // special form: write to a file at provide to LL
                            // JPEG => barcode writer would not recognize the format
                            string tempFilename = LlCore.LlGetTempFileName("picstream", fileExtension, 0);
                            AddTempFile(name, tempFilename);
                            File.WriteAllBytes(tempFilename, contentBytes);
                            Add(name, tempFilename, LlFieldType.Drawing);
                        }
                        else
                        {
                            // normal form: LL can recognize the original format
                            ms.Write(contentBytes, 0, contentBytes.Length);
                            Image image = Image.FromStream(ms, true);
                            // Fix #12041 Bug in Picture.SetImage
                            Bitmap bmp = new Bitmap(image);
                            bmp.SetResolution(image.HorizontalResolution, image.VerticalResolution);
                            Add(name, bmp);
                        }
                    }
                    catch (ArgumentException)
                    {
                        Add(name, GetEncoding(contentBytes).GetString(contentBytes));
                    }
                }
            }
            else if (value is System.Numerics.BigInteger)
            {
                Add(name, (double)(System.Numerics.BigInteger)value);
            }
            else
            {
                // fallback for all other objects: add the string representation
                Add(name, value.ToString());
            }
        }

        private static Encoding GetEncoding(byte[] buffer)
        {
            var encoding = Encoding.Default;
            int length = buffer.Length;
            if (length < 4)
            {
                return encoding;
            }

            if (buffer[0] == 0xEF && buffer[1] == 0xBB && buffer[2] == 0xBF)
            {
                encoding = Encoding.UTF8;
            }
            else if (buffer[0] == 0 && buffer[1] == 0 && buffer[2] == 0xFE && buffer[3] == 0xFF)
            {
                encoding = Encoding.UTF32;
            }
            else if (buffer[0] == 0x2B && buffer[1] == 0x2F && buffer[2] == 0x76)
            {
                encoding = Encoding.UTF7;
            }
            else if (buffer[0] == 0xFE && buffer[1] == 0xFF)
            {
                encoding = Encoding.GetEncoding(1201);
            }
            else if (buffer[0] == 0xFF && buffer[1] == 0xFE)
            {
                encoding = Encoding.GetEncoding(1200);
            }

            return encoding;
        }

        /// <summary>
        /// Add a nullable short value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The nullable short value.</param>
        /// <remarks>If the <see cref="Nullable{T}.HasValue"/> is false, the value (NULL) is displayed.</remarks>
        public virtual void Add(string name, short? value)
        {
            if (value.HasValue)
            {
                AddElement(name, value.Value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric_Integer);
            }
            else
            {
                AddElement(name, "(NULL)", LlFieldType.Numeric_Integer);
            }
        }

        /// <summary>
        /// Add a nullable int value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The nullable int value.</param>
        /// <remarks>If the <see cref="Nullable{T}.HasValue" /> is false, the value (NULL) is displayed.</remarks>
        public virtual void Add(string name, int? value)
        {
            if (value.HasValue)
            {
                AddElement(name, value.Value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric_Integer);
            }
            else
            {
                AddElement(name, "(NULL)", LlFieldType.Numeric_Integer);
            }
        }

        /// <summary>
        /// Add a nullable long value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The nullable long value.</param>
        /// <remarks>If the <see cref="Nullable{T}.HasValue" /> is false, the value (NULL) is displayed.</remarks>
        public virtual void Add(string name, long? value)
        {
            if (value.HasValue)
            {
                AddElement(name, value.Value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric_Integer);
            }
            else
            {
                AddElement(name, "(NULL)", LlFieldType.Numeric_Integer);
            }
        }

        /// <summary>
        /// Add a nullable float value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The nullable float value.</param>
        /// <remarks>If the <see cref="Nullable{T}.HasValue" /> is false, the value (NULL) is displayed.</remarks>
        public virtual void Add(string name, float? value)
        {
            if (value.HasValue)
            {
                AddElement(name, value.Value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric);
            }
            else
            {
                AddElement(name, "(NULL)", LlFieldType.Numeric);
            }
        }

        /// <summary>
        /// Add a nullable double value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The nullable double value.</param>
        /// <remarks>If the <see cref="Nullable{T}.HasValue" /> is false, the value (NULL) is displayed.</remarks>
        public virtual void Add(string name, double? value)
        {
            if (value.HasValue)
            {
                AddElement(name, value.Value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric);
            }
            else
            {
                AddElement(name, "(NULL)", LlFieldType.Numeric);
            }
        }

        /// <summary>
        /// Add a nullable decimal value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The nullable decimal value.</param>
        /// <remarks>If the <see cref="Nullable{T}.HasValue" /> is false, the value (NULL) is displayed.</remarks>
        public virtual void Add(string name, decimal? value)
        {
            if (value.HasValue)
            {
                AddElement(name, value.Value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric);
            }
            else
            {
                AddElement(name, "(NULL)", LlFieldType.Numeric);
            }
        }

        /// <summary>
        /// Add a nullable byte value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The nullable byte value.</param>
        /// <remarks>If the <see cref="Nullable{T}.HasValue" /> is false, the value (NULL) is displayed.</remarks>
        public virtual void Add(string name, byte? value)
        {
            if (value.HasValue)
            {
                AddElement(name, value.Value.ToString(CultureInfo.InvariantCulture), LlFieldType.Numeric_Integer);
            }
            else
            {
                AddElement(name, "(NULL)", LlFieldType.Numeric);
            }
        }

        /// <summary>
        /// Add a nullable bool value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The nullable bool value.</param>
        /// <remarks>If the <see cref="Nullable{T}.HasValue" /> is false, the value (NULL) is displayed.</remarks>
        public virtual void Add(string name, bool? value)
        {
            if (value.HasValue)
            {
                AddElement(name, value.Value ? "1" : "0", LlFieldType.Boolean);
            }
            else
            {
                AddElement(name, "(NULL)", LlFieldType.Boolean);
            }
        }

        /// <summary>
        /// Add a nullable DateTime value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The nullable DateTime value.</param>
        /// <remarks>If the <see cref="Nullable{T}.HasValue" /> is false, the value (NULL) is displayed.</remarks>
        public virtual void Add(string name, DateTime? value)
        {
            if (value.HasValue)
            {
                Add(name, value.Value);
            }
            else
            {
                AddElement(name, "(NULL)", LlFieldType.Date_Delphi);
            }
        }

        /// <summary>
        /// Add a string value to the collection supplying the <see cref="LlFieldType" />.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The string value.</param>
        public virtual void Add(string name, string value, LlFieldType fieldType)
        {
            AddElement(name, value, fieldType);
        }

        #endregion Add element methods

        #region Add other methods
        /// <summary>
        /// Add a stream value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The stream value.</param>
        public virtual void AddFromStream(string name, Stream value)
        {
            StreamReader sr = new StreamReader(value);
            Add(name, sr.ReadToEnd());
        }

        /// <summary>
        /// Add a stream value to the collection supplying the <see cref="LlFieldType" />.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The stream value.</param>
        public virtual void AddFromStream(string name, Stream value, LlFieldType fieldType)
        {
            StreamReader sr = new StreamReader(value);
            AddElement(name, sr.ReadToEnd(), fieldType);
        }

        /// <summary>
        /// Add a TextReader value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The TextReader value.</param>
        public virtual void AddFromTextReader(string name, TextReader value)
        {
            AddElement(name, value.ReadToEnd());
        }

        /// <summary>
        /// Add a TextReader value to the collection.
        /// </summary>
        /// <param name="name">The name of the element.</param>
        /// <param name="value">The TextReader value.</param>
        public virtual void AddFromTextReader(string name, TextReader value, LlFieldType fieldType)
        {
            AddElement(name, value.ReadToEnd(), fieldType);
        }

        /// <summary>
        /// Add all elements of a <see cref="NameObjectCollectionBase"/> to the collection.
        /// </summary>
        /// <param name="value">The value of the <see cref="NameObjectCollectionBase"/> containing the values.</param>
        public virtual void AddFromDictionary(NameObjectCollectionBase value)
        {
            AddFromDictionary(null, value, false);
        }

        /// <summary>
        /// Add all elements of a <see cref="NameObjectCollectionBase"/> to the collection.
        /// </summary>
        /// <param name="namePrefix">The prefix added to each element name.</param>
        /// <param name="value">The value of the <see cref="NameObjectCollectionBase"/> containing the values.</param>
        public virtual void AddFromDictionary(string namePrefix, NameObjectCollectionBase value)
        {
            AddFromDictionary(namePrefix, value, false);
        }

        /// <summary>
        /// Add all elements of a <see cref="NameObjectCollectionBase"/> to the collection, optionally analysing the structure using reflection.
        /// </summary>
        /// <param name="namePrefix">The prefix added to each element name.</param>
        /// <param name="value">The value of the <see cref="NameObjectCollectionBase"/> containing the values.</param>
        /// <param name="useReflection">True if the passed object should be analysed via reflection.</param>
        public virtual void AddFromDictionary(string namePrefix, NameObjectCollectionBase value, bool useReflection)
        {
            if (namePrefix == null)
            {
                namePrefix = "";
            }

            if (namePrefix.Length > 0 && !namePrefix.EndsWith("."))
            {
                namePrefix += ".";
            }

            var itemProperty = value.GetType().GetProperty("Item", new Type[] { typeof(String) });
            foreach (string key in value.Keys)
            {
                object obj = itemProperty.GetValue(value, new object[] { key });
                if (useReflection)
                {
                    AddFromObject(namePrefix + key, obj);
                }
                else
                {
                    Add(namePrefix + key, obj);
                }
            }
        }

        /// <summary>
        /// Add all elements of a <see cref="IDictionary"/> to the collection.
        /// </summary>
        /// <param name="value">The value of the <see cref="IDictionary"/> containing the values.</param>
        public virtual void AddFromDictionary(IDictionary value)
        {
            AddFromDictionary(null, value, false);
        }

        /// <summary>
        /// Add all elements of a <see cref="IDictionary"/> to the collection.
        /// </summary>
        /// <param name="namePrefix">The prefix added to each element name.</param>
        /// <param name="value">The value of the <see cref="IDictionary"/> containing the values.</param>
        public virtual void AddFromDictionary(string namePrefix, IDictionary value)
        {
            AddFromDictionary(namePrefix, value, false);
        }

        /// <summary>
        /// Add all elements of a <see cref="IDictionary"/> to the collection, optionally analysing the structure using reflection.
        /// </summary>
        /// <param name="namePrefix">The prefix added to each element name.</param>
        /// <param name="value">The value of the <see cref="IDictionary"/> containing the values.</param>
        /// <param name="useReflection">True if the passed object should be analysed via reflection.</param>
        public virtual void AddFromDictionary(string namePrefix, IDictionary value, bool useReflection)
        {
            if (namePrefix == null)
            {
                namePrefix = "";
            }

            if (namePrefix.Length > 0 && !namePrefix.EndsWith("."))
            {
                namePrefix += ".";
            }

            foreach (object key in value.Keys)
            {
                object obj = value[key];
                if (useReflection)
                {
                    AddFromObject(namePrefix + key.ToString(), obj);
                }
                else
                {
                    Add(namePrefix + key.ToString(), obj);
                }
            }
        }

        /// <summary>
        /// Add all elements of a data record to the collection.
        /// </summary>
        /// <param name="value">The data record (<see cref="IDataRecord"/>) containing the values.</param>
        public virtual void AddFromDataRecord(IDataRecord value)
        {
            AddFromDataRecord(null, value);
        }

        /// <summary>
        /// Add all elements of a data record to the collection.
        /// </summary>
        /// <param name="namePrefix">The prefix added to each element name.</param>
        /// <param name="value">The data record (<see cref="IDataRecord"/>) containing the values.</param>
        public virtual void AddFromDataRecord(string namePrefix, IDataRecord value)
        {
            if (namePrefix == null)
            {
                namePrefix = "";
            }

            if (namePrefix.Length > 0 && !namePrefix.EndsWith("."))
            {
                namePrefix += ".";
            }

            for (int i = 0; i < value.FieldCount; i++)
            {
                Add(namePrefix + value.GetName(i), value.GetValue(i));
            }
        }

        /// <summary>
        /// Add all elements of a data row to the collection.
        /// </summary>
        /// <param name="value">The data row (<see cref="DataRow"/>) containing the values.</param>
        public virtual void AddFromDataRecord(DataRow value)
        {
            AddFromDataRecord(null, value);
        }

        /// <summary>
        /// Add all elements of a data row to the collection.
        /// </summary>
        /// <param name="namePrefix">The prefix added to each element name.</param>
        /// <param name="value">The data record (<see cref="DataRow"/>) containing the values.</param>
        public virtual void AddFromDataRecord(string namePrefix, DataRow value)
        {
            if (namePrefix == null)
            {
                namePrefix = "";
            }

            if (namePrefix.Length > 0 && !namePrefix.EndsWith("."))
            {
                namePrefix += ".";
            }

            foreach (DataColumn dataColumn in value.Table.Columns)
            {
                Add(namePrefix + dataColumn.ColumnName, value[dataColumn]);
            }
        }

        [Obsolete("Just for backward compatibility with existing reports.")]
        public bool UseTypeNameForProperties
        {
            get;
            set;
        }

        /// <summary>
        /// Add all elements of an object by using Reflection. Public Properties and Fields are added.
        /// </summary>
        /// <param name="value">The object containing the values.</param>
        public virtual void AddFromObject(object value)
        {
            AddFromObject(null, value);
        }

        /// <summary>
        /// Add all elements of an object by using Reflection. Public Properties and Fields are added.
        /// </summary>
        /// <param name="namePrefix">The prefix added to each element name.</param>
        /// <param name="value">The object containing the values.</param>
        public virtual void AddFromObject(string namePrefix, object value)
        {
            AddFromObject(namePrefix, value, false);
        }

        /// <summary>
        /// Add all elements of an object by using Reflection
        /// </summary>
        /// <param name="namePrefix">The prefix added to each element name.</param>
        /// <param name="value">The object containing the values.</param>
        /// <param name="onlyBrowsableProperties">Defines if all properties of the object should be used, by default all properties with the <see cref="BrowsableAttribute"/> are used.</param>
        public virtual void AddFromObject(string namePrefix, object value, bool onlyBrowsableProperties)
        {
            Type objType = value.GetType();

            if (typeof(DataSet).IsAssignableFrom(objType) || typeof(DataTable).IsAssignableFrom(objType))
            {
                string type = value.GetType().FullName;
                throw new ListLabelException(string.Format("{0} is not supported.", type));
            }

            if (namePrefix == null)
            {
                namePrefix = "";
            }
            else
            {
                var sp = namePrefix.Split(new[] { '.' });
                if (sp.Length > m_LL.MaximumDataDefinitionRecursionDepth)
                    return;
            }

            if (namePrefix.Length > 0 && !namePrefix.EndsWith("."))
            {
                namePrefix += ".";
            }

            PropertyInfo[] propInfo;

            if (!onlyBrowsableProperties)
            {
                propInfo = objType.GetProperties();
            }
            else
            {
                propInfo = objType.GetProperties(BindingFlags.Instance | BindingFlags.Public);
            }

            bool isBrowsable;
            foreach (PropertyInfo info in propInfo)
            {
                isBrowsable = false;
                if (onlyBrowsableProperties)
                {
                    // Var is browseable if no BrowsableAttribute is defined or if the browsable attribute has value true (the default value)
                    foreach (object objAttr in info.GetCustomAttributes(true))
                    {
                        var attr = objAttr as BrowsableAttribute;
                        if (attr != null && !attr.Browsable)
                        {
                            isBrowsable = true;
                            break;
                        }
                    }
                }

                if (!isBrowsable && info.CanRead)
                {
                    if (info.GetIndexParameters().Length == 0)
                    {
                        object val = null;
                        try
                        {
                            val = info.GetValue(value, null);
                        }
                        catch (TargetInvocationException)
                        {
                            Add(namePrefix + info.Name, val);
                            continue;
                        }

                        if (val == null)
                        {
                            Type type = info.PropertyType;
                            if (type == typeof(Nullable<Int16>))
                            {
                                Add(namePrefix + info.Name, (Nullable<Int16>)val);
                            }
                            else if (type == typeof(Nullable<Int32>))
                            {
                                Add(namePrefix + info.Name, (Nullable<Int32>)val);
                            }
                            else if (type == typeof(Nullable<Int64>))
                            {
                                Add(namePrefix + info.Name, (Nullable<Int64>)val);
                            }
                            else if (type == typeof(Nullable<float>))
                            {
                                Add(namePrefix + info.Name, (Nullable<float>)val);
                            }
                            else if (type == typeof(Nullable<double>))
                            {
                                Add(namePrefix + info.Name, (Nullable<double>)val);
                            }
                            else if (type == typeof(Nullable<decimal>))
                            {
                                Add(namePrefix + info.Name, (Nullable<decimal>)val);
                            }
                            else if (type == typeof(Nullable<bool>))
                            {
                                Add(namePrefix + info.Name, (Nullable<bool>)val);
                            }
                            else if (type == typeof(Nullable<DateTime>))
                            {
                                Add(namePrefix + info.Name, (Nullable<DateTime>)val);
                            }
                            else if (type == typeof(string))
                            {
                                Add(namePrefix + info.Name, ((string)val));
                            }
                            else if (type == typeof(Nullable<char>))
                            {
                                Add(namePrefix + info.Name, ((char?)val).HasValue ? (int?)((char?)val).GetValueOrDefault() : (int?)null);
                            }
                        }
                        else if (val.GetType().IsArray || val.ToString().Contains("System.Drawing"))
                        {
                            Add(namePrefix + info.Name, val);
                        }
                        else
                        {
                            AddVarOrField(val, info, namePrefix);
                        }
                    }
                }
            }

            if (onlyBrowsableProperties)
            {
                // fields are only needed for serialization
                return;
            }

            foreach (FieldInfo fieldInfo in objType.GetFields())
            {
                object val = fieldInfo.GetValue(value);
                if (val == null)
                {
                    Type type = fieldInfo.FieldType;
                    if (type == typeof(Nullable<Int16>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<Int16>)val);
                    }
                    else if (type == typeof(Nullable<Int32>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<Int32>)val);
                    }
                    else if (type == typeof(Nullable<Int64>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<Int64>)val);
                    }
                    else if (type == typeof(Nullable<float>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<float>)val);
                    }
                    else if (type == typeof(Nullable<double>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<double>)val);
                    }
                    else if (type == typeof(Nullable<decimal>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<decimal>)val);
                    }
                    else if (type == typeof(Nullable<bool>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<bool>)val);
                    }
                    else if (type == typeof(Nullable<DateTime>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<DateTime>)val);
                    }
                    else if (type == typeof(string))
                    {
                        Add(namePrefix + fieldInfo.Name, ((string)val));
                    }
                    else if (type == typeof(Nullable<char>))
                    {
                        Add(namePrefix + fieldInfo.Name, ((char?)val).HasValue ? (int?)((char?)val).GetValueOrDefault() : (int?)null);
                    }
                }
                else if (val.GetType().IsArray || val.ToString().Contains("System.Drawing"))
                {
                    Add(namePrefix + fieldInfo.Name, val);
                }
                else
                {
                    AddVarOrField(val, fieldInfo, namePrefix);
                }
            }
        }

        /// <summary>
        /// Add all elements of an object by using Reflection
        /// </summary>
        /// <param name="namePrefix">The prefix added to each element name.</param>
        /// <param name="value">The object containing the values.</param>
        /// <param name="onlyBrowsableProperties">Defines if all properties of the object should be used, by default all properties with the <see cref="BrowsableAttribute"/> are used.</param>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public virtual void AddFromObjectCompatible(string namePrefix, object value, bool onlyBrowsableProperties)
        {
            if (namePrefix == null)
            {
                namePrefix = "";
            }

            if (namePrefix.Length > 0 && !namePrefix.EndsWith("."))
            {
                namePrefix += ".";
            }

            Type objType = value.GetType();

            PropertyInfo[] propInfo;

            if (!onlyBrowsableProperties)
            {
                propInfo = objType.GetProperties();
            }
            else
            {
                propInfo = objType.GetProperties(BindingFlags.Instance | BindingFlags.Public);
            }

            bool isBrowsable;
            foreach (PropertyInfo info in propInfo)
            {
                isBrowsable = false;
                if (onlyBrowsableProperties)
                {
                    // Var is browseable if no BrowsableAttribute is defined or if the browsable attribute has value true (the default value)
                    foreach (object objAttr in info.GetCustomAttributes(true))
                    {
                        var attr = objAttr as BrowsableAttribute;
                        if (attr != null && !attr.Browsable)
                        {
                            isBrowsable = true;
                            break;
                        }
                    }
                }

                if (!isBrowsable && info.CanRead)
                {
                    if (info.GetIndexParameters().Length == 0)
                    {
                        object val = info.GetValue(value, null);
                        if (val == null)
                        {
                            Type type = info.PropertyType;
                            if (type == typeof(Nullable<Int16>))
                            {
                                Add(namePrefix + info.Name, (Nullable<Int16>)val);
                            }
                            else if (type == typeof(Nullable<Int32>))
                            {
                                Add(namePrefix + info.Name, (Nullable<Int32>)val);
                            }
                            else if (type == typeof(Nullable<Int64>))
                            {
                                Add(namePrefix + info.Name, (Nullable<Int64>)val);
                            }
                            else if (type == typeof(Nullable<float>))
                            {
                                Add(namePrefix + info.Name, (Nullable<float>)val);
                            }
                            else if (type == typeof(Nullable<double>))
                            {
                                Add(namePrefix + info.Name, (Nullable<double>)val);
                            }
                            else if (type == typeof(Nullable<decimal>))
                            {
                                Add(namePrefix + info.Name, (Nullable<decimal>)val);
                            }
                            else if (type == typeof(Nullable<bool>))
                            {
                                Add(namePrefix + info.Name, (Nullable<bool>)val);
                            }
                            else if (type == typeof(Nullable<DateTime>))
                            {
                                Add(namePrefix + info.Name, (Nullable<DateTime>)val);
                            }
                            else if (type == typeof(string))
                            {
                                Add(namePrefix + info.Name, ((string)val));
                            }
                            else if (type == typeof(Nullable<char>))
                            {
                                Add(namePrefix + info.Name, ((char?)val).HasValue ? (int?)((char?)val).GetValueOrDefault() : (int?)null);
                            }
                        }
                        else if (val != null)
                        {
                            Add(namePrefix + info.Name, val);
                        }
                    }
                }
            }

            if (onlyBrowsableProperties)
            {
                // fields are only needed for serialization
                return;
            }

            foreach (FieldInfo fieldInfo in objType.GetFields())
            {
                object val = fieldInfo.GetValue(value);
                if (val == null)
                {
                    Type type = fieldInfo.FieldType;
                    if (type == typeof(Nullable<Int16>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<Int16>)val);
                    }
                    else if (type == typeof(Nullable<Int32>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<Int32>)val);
                    }
                    else if (type == typeof(Nullable<Int64>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<Int64>)val);
                    }
                    else if (type == typeof(Nullable<float>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<float>)val);
                    }
                    else if (type == typeof(Nullable<double>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<double>)val);
                    }
                    else if (type == typeof(Nullable<decimal>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<decimal>)val);
                    }
                    else if (type == typeof(Nullable<bool>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<bool>)val);
                    }
                    else if (type == typeof(Nullable<DateTime>))
                    {
                        Add(namePrefix + fieldInfo.Name, (Nullable<DateTime>)val);
                    }
                    else if (type == typeof(string))
                    {
                        Add(namePrefix + fieldInfo.Name, ((string)val));
                    }
                    else if (type == typeof(Nullable<char>))
                    {
                        Add(namePrefix + fieldInfo.Name, ((char?)val).HasValue ? (int?)((char?)val).GetValueOrDefault() : (int?)null);
                    }
                }
                else if (val != null)
                {
                    Add(namePrefix + fieldInfo.Name, val);
                }
            }
        }

        private void AddVarOrField(object obj, object info, string namePrefix)
        {
            if (info is FieldInfo)
            {
                var field = (FieldInfo)info;
                if (IsSimpleType(field.FieldType))
                {
                    Add(namePrefix + field.Name, obj);
                }
                else if (typeof(IEnumerable).IsAssignableFrom(field.FieldType))
                {
                    IEnumerator enumerator = ((IEnumerable)obj).GetEnumerator();
                    if (enumerator.MoveNext())
                    {
                        AddFromObject(namePrefix + (UseTypeNameForProperties ? obj.GetType().Name : field.Name), enumerator.Current);
                    }

                    if (enumerator is IDisposable)
                    {
                        (enumerator as IDisposable).Dispose();
                    }
                }
                else
                {
                    AddFromObject(namePrefix + (UseTypeNameForProperties ? obj.GetType().Name : field.Name), obj);
                }
            }
            else
            {
                var prop = (PropertyInfo)info;

                // Skip LINQ to SQL entity sets (not simple types)
                if (prop.PropertyType.ToString().Contains("System.Data.Linq.EntitySet"))
                {
                    return;
                }

                if (IsSimpleType(prop.PropertyType))
                {
                    Add(string.IsNullOrEmpty(namePrefix) ? prop.Name : namePrefix + prop.Name, obj);
                }
                else if (typeof(IEnumerable).IsAssignableFrom(prop.PropertyType))
                {
                    IEnumerator enumerator = ((IEnumerable)obj).GetEnumerator();
                    if (enumerator.MoveNext())
                    {
                        // Fix #18109 Wrong DataDefinition when using ObjectDataProvider (added the typename)
                        string typeName = (UseTypeNameForProperties ? obj.GetType().Name : prop.Name);
                        AddFromObject(string.IsNullOrEmpty(namePrefix) ? typeName : namePrefix + typeName, enumerator.Current);
                    }

                    if (enumerator is IDisposable)
                    {
                        (enumerator as IDisposable).Dispose();
                    }
                }
                else
                {
                    AddFromObject(namePrefix + (UseTypeNameForProperties ? obj.GetType().Name : prop.Name), obj);
                }
            }
        }

        private static bool IsSimpleType(Type type)
        {
            int index = Array.IndexOf(new Type[] { typeof(string), typeof(decimal), typeof(DateTime), typeof(DateTimeOffset), typeof(TimeSpan), typeof(Guid) }, type);
            return type.IsValueType || type.IsPrimitive || index > -1;
        }

        /// <summary>
        /// Internally used to add a graphics handle.
        /// </summary>
        /// <param name="name">Name of the element.</param>
        /// <param name="value">Handle to add.</param>
        /// <param name="fieldType">Field type.</param>
        public virtual void AddFromHandle(string name, IntPtr value, LlFieldType fieldType)
        {
            AddElement(name, value, fieldType);
        }
        
        internal void AddFromDataRow(DataRow value, string Prefix, AutoDefineElementHandler AutoDefineElements)
        {
            DataTable table = value.Table;
            bool suppressField = false;
            foreach (DataColumn col in table.Columns)
            {
                if (!col.ColumnName.StartsWith("__LL__"))
                {
                    string name;
                    if (!string.IsNullOrEmpty(Prefix))
                    {
                        if (!Prefix.EndsWith(":"))
                        {
                            name = Prefix + "." + col.ColumnName;
                        }
                        else
                        {
                            name = Prefix + col.ColumnName;
                        }
                    }
                    else
                    { 
                        name = col.ColumnName;
                    }
                    object content = value[col];

                    LlFieldType fieldType = GetFieldTypeFromDataColumn(col);
                    LlFieldType originalFieldType = fieldType;

                    if (AutoDefineElements != null)
                    {
                        var inArgs = new AutoDefineElementEventArgs(string.IsNullOrEmpty(m_LL.Core.FileNamePendingPrint), name, content, 0, fieldType);
                        AutoDefineElements(m_LL, inArgs);
                        name = inArgs.Name;
                        content = inArgs.Value;
                        suppressField = inArgs.Suppress;
                        fieldType = inArgs.FieldType;
                    }

                    if (!suppressField)
                    {
                        if (content != DBNull.Value)
                        {
                            if (originalFieldType == fieldType)
                                Add(name, content);
                            else
                            {
                                switch (fieldType)
                                {
                                    case LlFieldType.Date_YMD:
                                    case LlFieldType.Date_DMY:
                                    case LlFieldType.Date_MDY:
                                    case LlFieldType.Numeric:
                                    case LlFieldType.Numeric_Integer:
                                    case LlFieldType.Boolean:
                                        Add(name, content);
                                        break;
                                    default:
                                        Add(name, content.ToString(), fieldType);
                                        break;
                                }
                            }
                        }
                        else
                            Add(name, "(NULL)", fieldType);
                    }
                }
            }
        }

        // Internal for use in PropertySchema Extensions
        internal static LlFieldType GetFieldTypeFromDataColumn(DataColumn dc)
        {
            return GetFieldTypeFromDataType(dc.DataType);
        }

        internal static LlFieldType GetFieldTypeFromDataType(Type dataType)
        {
            if (dataType == null)
            {
                return LlFieldType.Unknown;
            }

            LlFieldType fieldType = LlFieldType.Unknown;

            Type originalType = dataType;

            lock (_lockObject)
            {
                if (!_fieldTypeCache.TryGetValue(dataType, out fieldType))
                {
                    if (dataType.IsGenericType &&
                        dataType.GetGenericTypeDefinition().Equals(typeof(Nullable<>)))
                    {
                        NullableConverter converter = new NullableConverter(dataType);
                        dataType = converter.UnderlyingType;
                    }

                    if (dataType == StringType || dataType == CharType)
                    {
                        fieldType = LlFieldType.Text;
                    }
                    else if (dataType == DateTimeType || dataType == TimeSpanType || dataType == DateTimeOffsetType)
                    {
                        fieldType = LlFieldType.Date;
                    }
                    else if (dataType == BooleanType)
                    {
                        fieldType = LlFieldType.Boolean;
                    }
                    else if (dataType == ByteType || dataType == Int16Type || dataType == Int32Type ||
                             dataType == Int64Type || dataType == SByteType || dataType == UInt16Type ||
                             dataType == UInt32Type || dataType == UInt64Type)
                    {
                        fieldType = LlFieldType.Numeric_Integer;
                    }
                    else if (dataType == DecimalType || dataType == SingleType || dataType == DoubleType)
                    {
                        fieldType = LlFieldType.Numeric;
                    }
                    else if (dataType.IsSubclassOf(typeof(Image)) || dataType == typeof(Image) ||
                             dataType == typeof(byte[]))
                    {
                        fieldType = LlFieldType.Drawing;
                    }
                    else if (dataType == typeof(byte[]))
                    {
                        fieldType = LlFieldType.Drawing_hBitmap;
                    }
                    else
                    {
                        fieldType = LlFieldType.Text;
                    }

                    _fieldTypeCache.Add(originalType, fieldType);
                }
            }

            return fieldType;
        }

        protected static readonly Type ByteType = Type.GetType("System.Byte");
        protected static readonly Type DecimalType = Type.GetType("System.Decimal");
        protected static readonly Type DoubleType = Type.GetType("System.Double");
        protected static readonly Type Int16Type = Type.GetType("System.Int16");
        protected static readonly Type Int32Type = Type.GetType("System.Int32");
        protected static readonly Type Int64Type = Type.GetType("System.Int64");
        protected static readonly Type SByteType = Type.GetType("System.SByte");
        protected static readonly Type SingleType = Type.GetType("System.Single");
        protected static readonly Type UInt16Type = Type.GetType("System.UInt16");
        protected static readonly Type UInt32Type = Type.GetType("System.UInt32");
        protected static readonly Type UInt64Type = Type.GetType("System.UInt64");
        protected static readonly Type StringType = Type.GetType("System.String");
        protected static readonly Type CharType = Type.GetType("System.Char");
        protected static readonly Type DateTimeType = Type.GetType("System.DateTime");
        protected static readonly Type DateTimeOffsetType = Type.GetType("System.DateTimeOffset");
        protected static readonly Type TimeSpanType = Type.GetType("System.TimeSpan");
        protected static readonly Type BooleanType = Type.GetType("System.Boolean");

        private static Dictionary<Type, LlFieldType> _fieldTypeCache = new Dictionary<Type, LlFieldType>();
        private static object _lockObject = new object();

        /// <summary>
        /// Add all elements of a DataRow, wich specified column prefix.
        /// </summary>
        /// <param name="value">The <see cref="DataRow"/> value to process.</param>
        /// <remarks>If the AutoDefineElements handler is set, the inArgs.Value from the source DataRow is overwritten from AutoDefineElement event handler values.</remarks>
        public virtual void AddFromDataRow(DataRow value)
        {
            AddFromDataRow(value, value.Table.TableName, null);
        }

        public virtual void AddFromDataRow(DataRow value, string Prefix)
        {
            AddFromDataRow(value, Prefix, null);
        }
        
        public virtual void AddFromInterface(DataProviders.ITableRow value)
        {
            AddFromInterface(value, value.TableName, null);
        }

        public virtual void AddFromInterface(DataProviders.ITableRow value, string Prefix)
        {
            AddFromInterface(value, Prefix, null);
        }

        internal void AddFromInterface(DataProviders.ITableRow value, string Prefix, AutoDefineElementHandler AutoDefineElements)
        {
            bool suppressField = false;
            foreach (DataProviders.ITableColumn col in value.Columns)
            {
                string name;
                if (!string.IsNullOrEmpty(Prefix))
                {
                    if (!Prefix.EndsWith(":"))
                    {
                        name = Prefix + "." + col.ColumnName;
                    }
                    else
                    {
                        name = Prefix + col.ColumnName;
                    }
                }
                else
                { 
                    name = col.ColumnName;
                }

                object content = col.Content;

                bool liveData = false;

                LlFieldType fieldType = col.FieldType;
                if (fieldType != LlFieldType.Unknown && col.Content != null && DBNull.Value != col.Content)
                {
                    liveData = true; // preserve it
                }
                else
                {
                    fieldType = GetFieldTypeFromDataType(col.DataType);
                }

                LlFieldType originalFieldType = fieldType;

                if (AutoDefineElements != null)
                {
                    var inArgs = new AutoDefineElementEventArgs(!m_LL.Core.IsPrinting, name, content, 0, fieldType);
                    inArgs.AssociatedTableRow = value;
                    AutoDefineElements(m_LL, inArgs);
                    name = inArgs.Name;
                    content = inArgs.Value;
                    suppressField = inArgs.Suppress;
                    fieldType = inArgs.FieldType;
                }

                if (!suppressField)
                {
                    if (content != DBNull.Value && content != null)
                    {
                        if (fieldType == LlFieldType.Text && col.DataType == typeof(object))
                        {
                            Add(name, content.ToString(), LlFieldType.Text);
                        }
                        else if (originalFieldType == fieldType && !liveData)
                        {
                            Add(name, content);
                        }
                        else
                        {
                            switch (fieldType)
                            {
                                case LlFieldType.Drawing:
                                    {
                                        if (content is System.Drawing.Image)
                                        {
                                            Add(name, content);
                                        }
                                        else
                                        {
                                            string contentString = content.ToString();
                                            using (Image image = GetImageFromBase64(contentString))
                                            {
                                                if (image != null)
                                                {
                                                    Add(name, image);
                                                }
                                                else
                                                {
                                                    Add(name, contentString, fieldType);
                                                }
                                            }
                                        }
                                    }
                                    break;
                                case LlFieldType.Date:
                                    {
                                        if (content is System.DateTime)
                                        {
                                            Add(name, content);
                                        }
                                        else
                                        {
                                            Add(name, content.ToString(), fieldType);
                                        }
                                    }
                                    break;
                                default:
                                    switch (fieldType)
                                    {
                                        case LlFieldType.Date_YMD:
                                        case LlFieldType.Date_DMY:
                                        case LlFieldType.Date_MDY:
                                        case LlFieldType.Numeric:
                                        case LlFieldType.Numeric_Integer:
                                        case LlFieldType.Boolean:
                                            Add(name, content);
                                            break;
                                        default:
                                            Add(name, content.ToString(), fieldType);
                                            break;
                                    }

                                    break;
                            }
                        }
                    }
                    else
                    {
                        if (fieldType == LlFieldType.Drawing_hBitmap || fieldType == LlFieldType.Drawing_hEMeta ||
                            fieldType == LlFieldType.Drawing_hMeta || fieldType == LlFieldType.Drawing)
                            AddElement(name, IntPtr.Zero, fieldType);
                        else
                            Add(name, "(NULL)", fieldType);
                    }

                }
            }
        }

        protected Image GetImageFromBase64(string content)
        {
            Image image = null;

            if (content == null ||
                content.Length == 0 ||
                content.Length % 4 != 0 ||
                content.Contains("\\")) // backslash could never occur within a base64 encoded string
                return null;
            try
            {
                var stream = new MemoryStream(Convert.FromBase64String(content));
                image = Image.FromStream(stream);
                if (!(image is Bitmap))
                    stream.Dispose();
            }
            catch (Exception ex)
            {
                if (!(ex is FormatException))
                    LoggingHelper.LogExceptionDetails(ex, null);
            }

            return image;
        }
        #endregion Add other methods

        #region User object methods

        public virtual void AddUserObject(string name, string value)
        {
            AddElement(name, value, LlFieldType.Drawing_UserObject);
        }

        public virtual void AddUserObject(string name, string value, DrawUserObjectHandler drawHandler)
        {
            AddElement(name, value, LlFieldType.Drawing_UserObject);
            if (drawHandler != null)
            {
                m_LL._userObjects[name.ToLower(System.Globalization.CultureInfo.InvariantCulture)] = drawHandler;
            }
        }

        #endregion User object methods
        #endregion Own/extended methods
        
        #region Helper functions for GDI handling

        /// <summary>
        /// <para>Internally used to delete the Windows' GDI object.</para>
        ///<para>Function deletes a logical pen, brush, font, bitmap, region, or palette, freeing all system
        ///resources associated with the object. After the object is deleted, the specified handle is no
        ///longer valid.
        ///</para>
        ///<para>Do not delete a drawing object (pen or brush) while it is still selected into a device
        ///context (DC).</para>
        ///<para>When a pattern brush is deleted, the bitmap associated with the brush is not deleted. The
        ///bitmap must be deleted independently.</para>
        /// </summary>
        protected virtual void DeleteGDIObject(IntPtr hObject)
        {
            switch (NativeMethods.GetObjectType(hObject))
            {
                case OBJ_BITMAP:
                    if (NativeMethods.DeleteObject(hObject) == false)
                    {
                        m_LL.Logger.Error(LogCategory.Net, "ElementBaseCollection.DeleteGDIObject: DeleteObject failed");
                    }
                    break;
                case OBJ_ENHMETAFILE:
                    if (NativeMethods.DeleteEnhMetaFile(hObject) == false)
                    {
                        m_LL.Logger.Error(LogCategory.Net, "ElementBaseCollection.DeleteGDIObject: DeleteEnhMetaFile failed");
                    }
                    break;
            }
        }
        
        // key: identifier of the current definition scope (object)
        private Dictionary<IntPtr, GenerationBufferedItemStore<IntPtr>> _gdiObjects = new Dictionary<IntPtr, GenerationBufferedItemStore<IntPtr>>();

        protected virtual void AddGDIObject(string name, IntPtr hObject)
        {
            IntPtr currentScopeKey = IntPtr.Zero;
            if (m_LL.Core.IsPrinting == true)
            {
                try
                {
                    currentScopeKey = m_LL.Core.LlDomGetCurrentObject(Dom.LlDomCurrentObjectLevel.Object);
                }
                catch (ListLabelException)
                {
                    // case happens in live preview: return value not recognized (it just does not matter)
                }
            }

            lock (_lockForGdiObjects)
            {
                if (!_gdiObjects.ContainsKey(currentScopeKey))
                {
                    _gdiObjects[currentScopeKey] = new GenerationBufferedItemStore<IntPtr>(_maximumGenerationCount);
                    _gdiObjects[currentScopeKey].ItemRemoving += new EventHandler<ItemRemovingEventArgs<IntPtr>>(GdiObjectRemoving);
                }
                _gdiObjects[currentScopeKey].Add(name, hObject);
            }
        }

        // key: identifier of the current definition scope (object)
        private Dictionary<IntPtr, GenerationBufferedItemStore<string>> _tempFiles = new Dictionary<IntPtr, GenerationBufferedItemStore<string>>();

        protected virtual void AddTempFile(string name, string fileName)
        {
            IntPtr currentScopeKey = IntPtr.Zero;
            if (m_LL.Core.IsPrinting == true)
            {
                try
                {
                    currentScopeKey = m_LL.Core.LlDomGetCurrentObject(Dom.LlDomCurrentObjectLevel.Object);
                }
                catch (ListLabelException)
                {
                    // case happens in live preview: return value not recognized (it just does not matter)
                }
            }

            lock (_lockForTempFileHelper)
            {
                if (!_tempFiles.ContainsKey(currentScopeKey))
                {
                    _tempFiles[currentScopeKey] = new GenerationBufferedItemStore<string>(_maximumGenerationCount);
                    _tempFiles[currentScopeKey].ItemRemoving += new EventHandler<ItemRemovingEventArgs<string>>(TempFileRemoving);
                }

                _tempFiles[currentScopeKey].Add(name, fileName);
            }
        }

        #endregion Helper functions for GDI handling

        #region IEnumerable-Methods
		
        public abstract ElementBaseEnumerator GetEnumerator();

		#endregion IEnumerable-Methods

		#region Member Variables
        protected ListLabel m_LL;
        protected Hashtable m_Values = new Hashtable();

        private bool disposed = false;

        protected const int OBJ_ENHMETAFILE = 13;
        protected const int OBJ_BITMAP = 7;

        private const int _maximumGenerationCount = 3;

        #endregion Member Variables
    }
}
