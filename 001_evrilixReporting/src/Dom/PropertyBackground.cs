/*
 * Wraps groups of report-object settings as typed string accessors over DomItem, with one class
 * per settings group. Each accessor passes a key to the inherited GetProperty or SetProperty. A
 * nested group is reached through GetObject, and its result is wrapped in a new instance of the
 * matching class on every read. The output-formatter classes build each key as FormatterType plus
 * a dot plus the setting name, so one formatter addresses only the keys under its own type. The
 * other classes use bare names relative to the item they wrap. Values go in and out as strings,
 * with no parsing or range checks here.
 */
namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Holds the numeric options shared by the double and currency formatters. All four
    /// constructors only forward to PropertyOutputFormatterBase, and subclasses supply a type
    /// string such as "DOUBLE" or "CURRENCY".
    /// </summary>
    public class PropertyOutputFormatterDoubleBase : PropertyOutputFormatterBase
    {
        /// <summary>
        /// The two attributes hide this constructor from property grids and IntelliSense. Being
        /// internal, it also keeps outside code from creating an instance with neither an item nor
        /// a type string.
        /// </summary>
        [System.ComponentModel.Browsable(false),
        System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyOutputFormatterDoubleBase() { }

        internal PropertyOutputFormatterDoubleBase(DomItem item) : base(item) { }

        internal PropertyOutputFormatterDoubleBase(string formatterType, DomItem item) : base(formatterType, item) { }

        internal PropertyOutputFormatterDoubleBase(string formatterType) : base(formatterType) { }


        /// <summary>
        /// The key is the formatter type joined to the setting name. When FormatterType is
        /// "DOUBLE", this reads and writes "DOUBLE.CountOfDecimals"; when it is "CURRENCY", the
        /// same member addresses "CURRENCY.CountOfDecimals".
        /// </summary>
        public string CountOfDecimals
        {
            get { return GetProperty(FormatterType + ".CountOfDecimals", true); }
            set { SetProperty(FormatterType + ".CountOfDecimals", value); }
        }
        /// <summary>
        /// Every other property in this class follows the same pattern. Renaming a member changes
        /// nothing stored, but editing its string literal changes the key that is looked up.
        /// </summary>
        public string DecimalSeparatorCharType
        {
            get { return GetProperty(FormatterType + ".DecimalSeparatorCharType", true); }
            set { SetProperty(FormatterType + ".DecimalSeparatorCharType", value); }
        }
        public string EmptyStringIfZero
        {
            get { return GetProperty(FormatterType + ".EmptyStringIfZero", true); }
            set { SetProperty(FormatterType + ".EmptyStringIfZero", value); }
        }
        public string ForceZeroBeforeDecimalSeparator
        {
            get { return GetProperty(FormatterType + ".ForceZeroBeforeDecimalSeparator", true); }
            set { SetProperty(FormatterType + ".ForceZeroBeforeDecimalSeparator", value); }
        }
        public string NegativeFormatType
        {
            get { return GetProperty(FormatterType + ".NegativeFormatType", true); }
            set { SetProperty(FormatterType + ".NegativeFormatType", value); }
        }

        public string ThousandsSeparatorCharType
        {
            get { return GetProperty(FormatterType + ".ThousandsSeparatorCharType", true); }
            set { SetProperty(FormatterType + ".ThousandsSeparatorCharType", value); }
        }
        public string ExponentialFormat
        {
            get { return GetProperty(FormatterType + ".ExponentialFormat", true); }
            set { SetProperty(FormatterType + ".ExponentialFormat", value); }
        }
        public string RemoveTrailingZeroes
        {
            get { return GetProperty(FormatterType + ".RemoveTrailingZeroes", true); }
            set { SetProperty(FormatterType + ".RemoveTrailingZeroes", value); }
        }
    }

    /// <summary>
    /// Adds ForceSign and Unit to the shared numeric options. The parameterless and public
    /// constructors give it the "DOUBLE" prefix.
    /// </summary>
    public class PropertyOutputFormatterDouble : PropertyOutputFormatterDoubleBase
    {
        [System.ComponentModel.Browsable(false),
        System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyOutputFormatterDouble() : base("DOUBLE") { }
        internal PropertyOutputFormatterDouble(DomItem item) : base(item) { }

        /// <summary>
        /// Rewraps an existing formatter as a double formatter by chaining to the internal (string,
        /// DomItem) overload with "DOUBLE". This compiles because PropertyOutputFormatterBase
        /// converts to DomItem. The other formatter classes pass their type string straight to the
        /// base, which has the same effect.
        /// </summary>
        public PropertyOutputFormatterDouble(PropertyOutputFormatterBase item) : this("DOUBLE", item) { }
        
        internal PropertyOutputFormatterDouble(string formatterType, DomItem item) : base(formatterType, item) { }

        /// <summary>
        /// Read with false as the second GetProperty argument. A write that raises
        /// LL_UnknownProperty_Exception is swallowed, so callers cannot tell from the setter
        /// whether the value was stored.
        /// </summary>
        public string ForceSign
        {
            get { return GetProperty(FormatterType + ".ForceSign", false); }
            set { try { SetProperty(FormatterType + ".ForceSign", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        public string Unit
        {
            get { return GetProperty(FormatterType + ".Unit", true); }
            set { SetProperty(FormatterType + ".Unit", value); }
        }
    }


    /// <summary>
    /// Extends the shared numeric options with a currency symbol and a positive format under the
    /// "CURRENCY" prefix. Unlike the double formatter, it has no ForceSign or Unit.
    /// </summary>
    public class PropertyOutputFormatterCurrency : PropertyOutputFormatterDoubleBase
    {
        [System.ComponentModel.Browsable(false),
        System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyOutputFormatterCurrency() : base("CURRENCY") { }
        internal PropertyOutputFormatterCurrency(DomItem item) : base(item) { }

        public PropertyOutputFormatterCurrency(PropertyOutputFormatterBase item) : base("CURRENCY", item) { }
        
        public string CurrencySymbol
        {
            get { return GetProperty(FormatterType + ".CurrencySymbol", true); }
            set { SetProperty(FormatterType + ".CurrencySymbol", value); }
        }
        public string PositiveFormatType
        {
            get { return GetProperty(FormatterType + ".PositiveFormatType", true); }
            set { SetProperty(FormatterType + ".PositiveFormatType", value); }
        }
    }

    /// <summary>
    /// Carries FormatTemplate and FormatType under the "DATE" prefix and overrides the existence
    /// check for those two names.
    /// </summary>
    public class PropertyOutputFormatterDate : PropertyOutputFormatterBase
    {
        [System.ComponentModel.Browsable(false), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyOutputFormatterDate() : base("DATE") { }
        internal PropertyOutputFormatterDate(DomItem item) : base(item) { }

        public PropertyOutputFormatterDate(PropertyOutputFormatterBase item) : base("DATE", item) { }

        public string FormatTemplate
        {
            get { return GetProperty(FormatterType + ".FormatTemplate", true); }
            set { SetProperty(FormatterType + ".FormatTemplate", value); }
        }

        /// <summary>
        /// The comparison uses the bare names, not the prefixed keys, and is exact and
        /// case-sensitive. "FormatType" returns true without asking the base, while "formattype" or
        /// "DATE.FormatType" still go to base.PropertyExists.
        /// </summary>
        public override bool PropertyExists(string propertyName)
        {
            // These properties always exist
            if (propertyName == "FormatTemplate" || propertyName == "FormatType")
                return true;

            return base.PropertyExists(propertyName);
        }

        public string FormatType
        {
            get { return GetProperty(FormatterType + ".FormatType", true); }
            set { SetProperty(FormatterType + ".FormatType", value); }
        }
    }

    /// <summary>
    /// Wraps the date or time part of a date-time formatter. Its keys are therefore bare names
    /// relative to that part rather than prefixed with a formatter type.
    /// </summary>
    public class PropertyDateTimeFormat : DomItem
    {
        [System.ComponentModel.Browsable(false), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyDateTimeFormat() { }

        public PropertyDateTimeFormat(DomItem item) : base(item) { }

        public string FormatTemplate
        {
            get { return GetProperty("FormatTemplate", true); }
            set { SetProperty("FormatTemplate", value); }
        }

        public string FormatType
        {
            get { return GetProperty("FormatType", true); }
            set { SetProperty("FormatType", value); }
        }
    }

    /// <summary>
    /// Has the same two keys as the date formatter, under the "TIME" prefix. It does not override
    /// PropertyExists, so existence checks for them go to the base.
    /// </summary>
    public class PropertyOutputFormatterTime : PropertyOutputFormatterBase
    {
        [System.ComponentModel.Browsable(false),
        System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyOutputFormatterTime() : base("TIME") { }
        internal PropertyOutputFormatterTime(DomItem item) : base(item) { }

        public PropertyOutputFormatterTime(PropertyOutputFormatterBase item) : base("TIME", item) { }

        public string FormatTemplate
        {
            get { return GetProperty(FormatterType + ".FormatTemplate", true); }
            set { SetProperty(FormatterType + ".FormatTemplate", value); }
        }
        public string FormatType
        {
            get { return GetProperty(FormatterType + ".FormatType", true); }
            set { SetProperty(FormatterType + ".FormatType", value); }
        }
    }

    public class PropertyOutputFormatterDateTime : PropertyOutputFormatterBase
    {
        [System.ComponentModel.Browsable(false),
        System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyOutputFormatterDateTime() : base("DATETIME") { }
        internal PropertyOutputFormatterDateTime(DomItem item) : base(item) { }

        public PropertyOutputFormatterDateTime(PropertyOutputFormatterBase item) : base("DATETIME", item) { }
        
        /// <summary>
        /// When FormatterType is "DATETIME", each read calls GetObject for "DATETIME.Date" and
        /// wraps the result in a new PropertyDateTimeFormat. There is no setter, so the part is
        /// changed through the wrapper's own properties rather than replaced; Time below works the
        /// same way with ".Time".
        /// </summary>
        public PropertyDateTimeFormat Date
        {
            get { return new PropertyDateTimeFormat(GetObject(FormatterType + ".Date", true)); }
        }
        public PropertyDateTimeFormat Time
        {
            get { return new PropertyDateTimeFormat(GetObject(FormatterType + ".Time", true)); }
        }
        public string Separator
        {
            get { return GetProperty(FormatterType + ".Separator", true); }
            set { SetProperty(FormatterType + ".Separator", value); }
        }
        public string TimeAtLeft
        {
            get { return GetProperty(FormatterType + ".TimeAtLeft", true); }
            set { SetProperty(FormatterType + ".TimeAtLeft", value); }
        }
    }

    /// <summary>
    /// Derives from PropertyOutputFormatterBase rather than the double base. The numeric options it
    /// shares with that base are therefore declared again here under the "PERCENTAGE" prefix, next
    /// to ForceSign and MultiplyBy100.
    /// </summary>
    public class PropertyOutputFormatterPercentage : PropertyOutputFormatterBase
    {
        [System.ComponentModel.Browsable(false),
        System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyOutputFormatterPercentage() : base("PERCENTAGE") { }
        internal PropertyOutputFormatterPercentage(DomItem item) : base(item) { }

        public PropertyOutputFormatterPercentage(PropertyOutputFormatterBase item) : base("PERCENTAGE", item) { }



        public string ForceSign
        {
            get { return GetProperty(FormatterType + ".ForceSign", false); }
            set { try { SetProperty(FormatterType + ".ForceSign", value); } catch (LL_UnknownProperty_Exception) { } }
        }
        /// <summary>
        /// As with ForceSign, a write that raises LL_UnknownProperty_Exception is swallowed. Code
        /// that sets this cannot rely on the setter to report that the key was absent.
        /// </summary>
        public string MultiplyBy100
        {
            get { return GetProperty(FormatterType + ".MultiplyBy100", false); }
            set { try { SetProperty(FormatterType + ".MultiplyBy100", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        public string CountOfDecimals
        {
            get { return GetProperty(FormatterType + ".CountOfDecimals", true); }
            set { SetProperty(FormatterType + ".CountOfDecimals", value); }
        }
        public string DecimalSeparatorCharType
        {
            get { return GetProperty(FormatterType + ".DecimalSeparatorCharType", true); }
            set { SetProperty(FormatterType + ".DecimalSeparatorCharType", value); }
        }
        public string EmptyStringIfZero
        {
            get { return GetProperty(FormatterType + ".EmptyStringIfZero", true); }
            set { SetProperty(FormatterType + ".EmptyStringIfZero", value); }
        }
        public string ForceZeroBeforeDecimalSeparator
        {
            get { return GetProperty(FormatterType + ".ForceZeroBeforeDecimalSeparator", true); }
            set { SetProperty(FormatterType + ".ForceZeroBeforeDecimalSeparator", value); }
        }
        public string NegativeFormatType
        {
            get { return GetProperty(FormatterType + ".NegativeFormatType", true); }
            set { SetProperty(FormatterType + ".NegativeFormatType", value); }
        }

        public string ThousandsSeparatorCharType
        {
            get { return GetProperty(FormatterType + ".ThousandsSeparatorCharType", true); }
            set { SetProperty(FormatterType + ".ThousandsSeparatorCharType", value); }
        }
    }


    /// <summary>
    /// Declares its own copies of three numeric options, plus FormatType, InputDataType and
    /// OmitEmptyParts, under the "DEGREE" prefix. None of its setters catch exceptions, so anything
    /// SetProperty throws reaches the caller.
    /// </summary>
    public class PropertyOutputFormatterDegree : PropertyOutputFormatterBase
    {
        [System.ComponentModel.Browsable(false), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyOutputFormatterDegree() : base("DEGREE") { }
        internal PropertyOutputFormatterDegree(DomItem item) : base(item) { }

        public PropertyOutputFormatterDegree(PropertyOutputFormatterBase item) : base("DEGREE", item) { }
        
        public string CountOfDecimals
        {
            get { return GetProperty(FormatterType + ".CountOfDecimals", true); }
            set { SetProperty(FormatterType + ".CountOfDecimals", value); }
        }
        public string DecimalSeparatorCharType
        {
            get { return GetProperty(FormatterType + ".DecimalSeparatorCharType", true); }
            set { SetProperty(FormatterType + ".DecimalSeparatorCharType", value); }
        }
        public string EmptyStringIfZero
        {
            get { return GetProperty(FormatterType + ".EmptyStringIfZero", true); }
            set { SetProperty(FormatterType + ".EmptyStringIfZero", value); }
        }
        public string FormatType
        {
            get { return GetProperty(FormatterType + ".FormatType", true); }
            set { SetProperty(FormatterType + ".FormatType", value); }
        }

        public string InputDataType
        {
            get { return GetProperty(FormatterType + ".InputDataType", true); }
            set { SetProperty(FormatterType + ".InputDataType", value); }
        }
        public string OmitEmptyParts
        {
            get { return GetProperty(FormatterType + ".OmitEmptyParts", true); }
            set { SetProperty(FormatterType + ".OmitEmptyParts", value); }
        }
    }

    /// <summary>
    /// The prefix is "DATEDIFF", not the class name, so its single key becomes
    /// "DATEDIFF.FormatType".
    /// </summary>
    public class PropertyOutputFormatterDateTimeDiff : PropertyOutputFormatterBase
    {
        [System.ComponentModel.Browsable(false),
        System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyOutputFormatterDateTimeDiff() : base("DATEDIFF") { }
        internal PropertyOutputFormatterDateTimeDiff(DomItem item) : base(item) { }

        public PropertyOutputFormatterDateTimeDiff(PropertyOutputFormatterBase item) : base("DATEDIFF", item) { }
        
        public string FormatType
        {
            get { return GetProperty(FormatterType + ".FormatType", true); }
            set { SetProperty(FormatterType + ".FormatType", value); }
        }
    }

    /// <summary>
    /// Plain accessors over Level and Text of the wrapped item, and only internal code can create
    /// an instance.
    /// </summary>
    public class PropertyBookmark : DomItem
    {
        internal PropertyBookmark(DomItem item) : base(item) { }

        public string Level
        {
            get { return GetProperty("Level", true); }
            set { SetProperty("Level", value); }
        }
        public string Text
        {
            get { return GetProperty("Text", true); }
            set { SetProperty("Text", value); }
        }
    }

    /// <summary>
    /// Reads and writes the bare keys Line, Force and FlowControl of the wrapped item, with no
    /// exception handling.
    /// </summary>
    public class PropertyFieldWrapping : DomItem
    {
        internal PropertyFieldWrapping(DomItem item) : base(item) { }


        public string Line
        {
            get { return GetProperty("Line", true); }
            set { SetProperty("Line", value); }
        }
        public string Force
        {
            get { return GetProperty("Force", true); }
            set { SetProperty("Force", value); }
        }
        public string FlowControl
        {
            get { return GetProperty("FlowControl", true); }
            set { SetProperty("FlowControl", value); }
        }
    }

    /// <summary>
    /// Has the same Count and Distance keys as PropertyColumns, but lacks the two column-break
    /// keys.
    /// </summary>
    public class PropertyDefaultColumns : DomItem
    {
        internal PropertyDefaultColumns(DomItem item) : base(item) { }
        
        public string Count
        {
            get { return GetProperty("Count", true); }
            set { SetProperty("Count", value); }
        }
        public string Distance
        {
            get { return GetProperty("Distance", true); }
            set { SetProperty("Distance", value); }
        }
    }

    /// <summary>
    /// Count and Distance behave as in PropertyDefaultColumns. The two break keys below are read
    /// with false, and their setters drop LL_UnknownProperty_Exception, so a failed write there is
    /// silent.
    /// </summary>
    public class PropertyColumns : DomItem
    {
        internal PropertyColumns(DomItem item) : base(item) { }

        public string Count
        {
            get { return GetProperty("Count", true); }
            set { SetProperty("Count", value); }
        }
        public string Distance
        {
            get { return GetProperty("Distance", true); }
            set { SetProperty("Distance", value); }
        }
        public string ColumnBreakCondition
        {
            get { return GetProperty("ColumnBreakCondition", false); }
            set { try { SetProperty("ColumnBreakCondition", value); } catch (LL_UnknownProperty_Exception) { } }
        }
        public string ColumnBreakBefore
        {
            get { return GetProperty("ColumnBreakBefore", false); }
            set { try { SetProperty("ColumnBreakBefore", value); } catch (LL_UnknownProperty_Exception) { } }
        }
    }

    public class PropertyDisplay : DomItem
    {
        internal PropertyDisplay(DomItem item) : base(item) { }

        public string OriginalSize
        {
            get { return GetProperty("OriginalSize", true); }
            set { SetProperty("OriginalSize", value); }
        }
        /// <summary>
        /// Read with false, like the keys whose setters swallow LL_UnknownProperty_Exception. This
        /// setter catches nothing, however, so any exception from SetProperty reaches the caller.
        /// </summary>
        public string Alignment
        {
            get { return GetProperty("Alignment", false); }
            set { SetProperty("Alignment", value); }
        }
        public string Isotropic
        {
            get { return GetProperty("Isotropic", true); }
            set { SetProperty("Isotropic", value); }
        }
    }

    /// <summary>
    /// Groups a background's visibility and rounding with three nested parts: filling, frame and
    /// shadow.
    /// </summary>
    public class PropertyBackground : DomItem
    {
        internal PropertyBackground(DomItem item) : base(item) { }

        public string Visible
        {
            get { return GetProperty("Visible", true); }
            set { SetProperty("Visible", value); }
        }
        /// <summary>
        /// Filling, Frame and Shadow have no setters, and each read wraps the result of GetObject
        /// in a new instance. Callers change them through the returned wrapper and should not
        /// compare two reads by reference.
        /// </summary>
        public PropertyFillingWithBitmap Filling
        {
            get { return new PropertyFillingWithBitmap(GetObject("Filling", true)); }
        }
        public PropertyRectangleFrame Frame
        {
            get { return new PropertyRectangleFrame(GetObject("Frame", true)); }
        }
        public string Rounding
        {
            get { return GetProperty("Rounding", true); }
            set { SetProperty("Rounding", value); }
        }
        public PropertyShadow Shadow
        {
            get { return new PropertyShadow(GetObject("Shadow", true)); }
        }
    }
}
