/*
 * Serves as the base for input columns: each constructor gives the DOM object the type
 * "InputObject", and the derived collection constructors then set their own type code. Most
 * properties tolerate items that lack them, returning an empty string or null on read and dropping
 * writes, while ConditionalFormatter is cached after its first read.
 */
namespace evrilix.Reporting.Dom
{
    public class TableInputFieldBase : TableField, IDomItemWithConditionalFormatter
    {
        /// <summary>
        /// Cache for ConditionalFormatter; it stays null until the first read.
        /// </summary>
        CollectionConditionalFormatterItems _conditionalFormatter;
        internal TableInputFieldBase() : base("InputObject")
        {
        }

        public TableInputFieldBase(string objectType, CollectionTableFieldBases itemCollection, int index) : base("InputObject", itemCollection, index)
        {
        }
        public TableInputFieldBase(string objectType, DomItem item) : base("InputObject", item)
        {
        }

        public string InputObjectType { get { try { return this.GetProperty("InputObjectType"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("InputObjectType", value); } catch (LL_UnknownProperty_Exception) { }; } }

        public CollectionConditionalFormatterItems ConditionalFormatter
        {
            get
            {
                // Unlike the other members here, this getter has no catch, so an unknown
                // ConditionalFormatter property reaches the caller as an exception.
                if (_conditionalFormatter == null)
                {
                    this._conditionalFormatter = new CollectionConditionalFormatterItems(GetObject("ConditionalFormatter"));
                    this._conditionalFormatter.InitializeList();
                }
                return this._conditionalFormatter;
            }
        }

        /// <summary>
        /// Returns null when the item has no Font object.
        /// </summary>
        public PropertyFontExt Font { get { try { return new PropertyFontExt(GetObject("Font")); } catch (LL_UnknownProperty_Exception) { return null; } } }

        /// <summary>
        /// When FixedHeight is unknown, reads give an empty string and writes return early.
        /// </summary>
        public string FixedHeight { get { try { return GetProperty("FixedHeight"); } catch (LL_UnknownProperty_Exception) { return string.Empty; }} set { try { SetProperty("FixedHeight", value); } catch (LL_UnknownProperty_Exception) { return; } } }

        /// <summary>
        /// Returns null when the item has no Filling object.
        /// </summary>
        public PropertyFillingWithBitmap Filling { get { try { return new PropertyFillingWithBitmap(GetObject("Filling")); } catch (LL_UnknownProperty_Exception) { return null; } } }

        public string ToolTip { get { try { return GetProperty("ToolTip"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("ToolTip", value); } catch (LL_UnknownProperty_Exception) { }; } }

        public string Uneditable { get { try { return GetProperty("Uneditable"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("Uneditable", value); } catch (LL_UnknownProperty_Exception) { }; } }
    }
}
