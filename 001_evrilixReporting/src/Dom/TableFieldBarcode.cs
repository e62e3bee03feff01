/*
 * Represents a barcode column in a table, created either appended to or inserted into a field
 * collection, or wrapped around an existing DOM item. BarcodeType converts between the stored
 * integer and the LlBarcodeType enum by adding or removing one fixed high bit, and Source is
 * passed through a helper cast.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldBarcode : TableFieldBase
    {
        internal TableFieldBarcode() : base("Barcode")
        {
        }

        /// <summary>
        /// Appends the new field by inserting it at the collection's current Count.
        /// </summary>
        public TableFieldBarcode(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
        }

        public TableFieldBarcode(CollectionTableFieldBases itemCollection, int index) : base("Barcode", itemCollection, index)
        {
        }
        internal TableFieldBarcode(DomItem item) : base("Barcode", item)
        {
        }

        /// <summary>
        /// Gives the Source property a group name of "1." followed by a string loaded from the
        /// core; every other property keeps the base grouping.
        /// </summary>
        internal override string ModifyGroupName(string propertyName, string groupName)
        {
            if (propertyName == "Source")
                return "1." + Parent.Core.LoadString(33607);
            else
                return base.ModifyGroupName(propertyName, groupName);
        }

        public LlBarcodeType BarcodeType
        {
            // Parses the stored integer, sets bit 1073741824 (2^30) and parses the decimal result
            // into the enum; for example, stored "5" becomes 1073741829.
            get { return (LlBarcodeType)System.Enum.Parse(typeof(LlBarcodeType), string.Format("{0}", int.Parse(GetProperty("BarcodeType")) | 1073741824)); }
            // Subtracts the same constant before storing, so 1073741829 is written back as "5";
            // the round trip holds only for enum values that have that bit set.
            set { SetProperty("BarcodeType", string.Format("{0}", ((int)value - 1073741824))); }
        }

        public PropertyTableFieldBarCodeSource Source =>
            Helper.SafeTableFieldBarcodeSourceCast(new PropertyTableFieldBarCodeSource(GetObject("Source")), this);

        public string AlignmentVertical { get => GetProperty("AlignmentVertical"); set => SetProperty("AlignmentVertical", value); }
        public string BarRatio { get => GetProperty("BarRatio"); set => SetProperty("BarRatio", value); }
        public string Direction { get => GetProperty("Direction"); set => SetProperty("Direction", value); }
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
        public PropertyFixedBarOptions FixedBarOptions => new PropertyFixedBarOptions(GetObject("FixedBarOptions"));

        public PropertyMatchDevicePixel MatchDevicePixel
        {
            get
            {
                // The catch has no filter, so any exception raised while reading, not only an
                // unknown property, gives null.
                try { return new PropertyMatchDevicePixel(GetObject("MatchDevicePixel")); }
                catch { return null; }
            }
        }

        public string BarColor { get => GetProperty("BarColor"); set => SetProperty("BarColor", value); }
        public string Contents { get => GetProperty("Contents"); set => SetProperty("Contents", value); }
        public PropertyFontExt Font => new PropertyFontExt(GetObject("Font"));
        public string Height { get => GetProperty("Height"); set => SetProperty("Height", value); }
        public string WithText { get => GetProperty("WithText"); set => SetProperty("WithText", value); }
    }
}
