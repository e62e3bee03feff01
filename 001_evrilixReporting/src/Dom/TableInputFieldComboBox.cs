/*
 * Represents a combo box input column. The collection constructors overwrite the "InputObject"
 * type set by the base with "2", while wrappers around existing items keep the base type. Every
 * property tolerates items that lack it.
 */
namespace evrilix.Reporting.Dom
{
    public class TableInputFieldComboBox : TableInputFieldBase
    {
        internal TableInputFieldComboBox()
        {
        }

        public TableInputFieldComboBox(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
            this.InternalObjectType = "2";
        }
        public TableInputFieldComboBox(CollectionTableFieldBases itemCollection, int index) : base ("InputObject", itemCollection, index)
        {
            // Runs after the base constructor has created and inserted the item, so it replaces
            // the "InputObject" value set there.
            this.InternalObjectType = "2";
        }
        internal TableInputFieldComboBox(DomItem item) : base("InputObject", item)
        {
        }

        /// <summary>
        /// Reads give an empty string and writes are dropped when the item lacks Editable; the same
        /// pattern holds for the string properties below.
        /// </summary>
        public string Editable { get { try { return this.GetProperty("Editable"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("Editable", value); } catch (LL_UnknownProperty_Exception) { }; } }
        /// <summary>
        /// Choices is passed through as a single string; any splitting into entries is left to the
        /// DOM side.
        /// </summary>
        public string Choices { get { try { return GetProperty("Choices"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("Choices", value); } catch (LL_UnknownProperty_Exception) { }; } }
        public string Alignment { get { try { return GetProperty("Alignment"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("Alignment", value); } catch (LL_UnknownProperty_Exception) { }; } }

        public string FieldName { get { try { return this.GetProperty("FieldName"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("FieldName", value); } catch (LL_UnknownProperty_Exception) { }; } }
        public string NeedInput { get { try { return GetProperty("NeedInput"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("NeedInput", value); } catch (LL_UnknownProperty_Exception) { }; } }

        /// <summary>
        /// Returns null when the item has no Verification object; otherwise each read builds a new
        /// wrapper.
        /// </summary>
        public PropertyInputEditVerification Verification { get { try { return new PropertyInputEditVerification(GetObject("Verification")); } catch (LL_UnknownProperty_Exception) { return null; } } }
    }
}
