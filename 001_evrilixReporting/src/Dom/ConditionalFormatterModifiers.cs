namespace evrilix.Reporting.Dom
{
    /// <summary>
    ///	Represents the modification functionality attached to a conditional formatting item.
    /// </summary>
    public class ConditionalFormatterModifiers : DomItem
    {
        /// <exclude />
        public ConditionalFormatterModifiers(DomItem item)
            : base(item)
        {
        }

        /// <summary>
        /// Gets/sets the font or frame color in Windows format (Blue*65536 + Green*256 + Red).
        /// </summary>
        public string Color
        {
            get
            {
                try
                {
                    return GetProperty("Color");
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
                    SetProperty("Color", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        /// Gets/sets the font for the ConditionalFormatterItem object.
        /// </summary>
        public PropertyFontExt Font
        {
            get
            {
                try
                {
                    return new PropertyFontExt(GetObject("Font"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }
        /// <summary>
        ///	Gets/sets the frame for the cell.
        /// </summary>
        public PropertyFrameExt Frame
        {
            get
            {
                try
                {
                    return new PropertyFrameExt(GetObject("Frame"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Gets/sets the formatter definition.
        /// </summary>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get
            {
                try
                {
                    return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter")));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
            internal set
            {
                ReplaceObject("OutputFormatter", value);
            }
        }
    }
}
