/*
 * Represents a single-line or multi-line edit input column. The collection constructors overwrite
 * the "InputObject" type set by the base with "0", while wrappers around existing items keep the
 * base type. Every property tolerates items that lack it.
 */
namespace evrilix.Reporting.Dom
{
    public class TableInputFieldEdit : TableInputFieldBase
    {
        internal TableInputFieldEdit()
        {
        }

        public TableInputFieldEdit(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
            this.InternalObjectType = "0";
        }
        public TableInputFieldEdit(CollectionTableFieldBases itemCollection, int index) : base ("InputObject", itemCollection, index)
        {
            // Runs after the base constructor has created and inserted the item, so it replaces
            // the "InputObject" value set there.
            this.InternalObjectType = "0";
        }
        internal TableInputFieldEdit(DomItem item) : base("InputObject", item)
        {
        }

        /// <summary>
        /// Reads give an empty string and writes are dropped when the item lacks Alignment; the
        /// string properties below follow the same pattern.
        /// </summary>
        public string Alignment { get { try { return this.GetProperty("Alignment"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("Alignment", value); } catch (LL_UnknownProperty_Exception) { }; } }

        public string DefaultValueText { get { try { return GetProperty("DefaultValueText"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("DefaultValueText", value); } catch (LL_UnknownProperty_Exception) { }; } }

        public string FieldName { get { try { return this.GetProperty("FieldName"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("FieldName", value); } catch (LL_UnknownProperty_Exception) { }; } }

        /// <summary>
        /// Multiline is stored as a string, so any value the DOM accepts is passed through without
        /// a check here.
        /// </summary>
        public string Multiline { get { try { return GetProperty("Multiline"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("Multiline", value); } catch (LL_UnknownProperty_Exception) { }; } }

        public string NeedInput { get { try { return GetProperty("NeedInput"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("NeedInput", value); } catch (LL_UnknownProperty_Exception) { }; } }
        /// <summary>
        /// Returns null when the item has no Verification object; otherwise each read builds a new
        /// wrapper.
        /// </summary>
        public PropertyInputEditVerification Verification { get { try { return new PropertyInputEditVerification(GetObject("Verification")); } catch (LL_UnknownProperty_Exception) { return null; } } }
    }
}
