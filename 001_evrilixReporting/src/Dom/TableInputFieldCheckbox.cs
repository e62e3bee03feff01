/*
 * Represents a checkbox input column. The collection constructors overwrite the "InputObject" type
 * set by the base with "1", while wrappers around existing items keep the base type.
 */
namespace evrilix.Reporting.Dom
{
    public class TableInputFieldCheckbox : TableInputFieldBase
    {
        internal TableInputFieldCheckbox()
        {
        }

        public TableInputFieldCheckbox(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
            this.InternalObjectType = "1";
        }
        public TableInputFieldCheckbox(CollectionTableFieldBases itemCollection, int index) : base ("InputObject", itemCollection, index)
        {
            // Runs after the base constructor has created and inserted the item, so it replaces
            // the "InputObject" value set there.
            this.InternalObjectType = "1";
        }
        internal TableInputFieldCheckbox(DomItem item) : base("InputObject", item)
        {
        }

        public string FieldName { get { try { return this.GetProperty("FieldName"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("FieldName", value); } catch (LL_UnknownProperty_Exception) { }; } }
        /// <summary>
        /// Unlike its sibling properties, an unknown CheckboxType reads as null rather than an
        /// empty string, so callers have to check for null.
        /// </summary>
        public string CheckboxType { get { try { return GetProperty("CheckboxType"); } catch (LL_UnknownProperty_Exception) { return null; } } set { try { this.SetProperty("CheckboxType", value); } catch (LL_UnknownProperty_Exception) { }; } }

        /// <summary>
        /// Reads give an empty string and writes are dropped when the item lacks DefaultValueBool.
        /// </summary>
        public string DefaultValueBool { get { try { return GetProperty("DefaultValueBool"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("DefaultValueBool", value); } catch (LL_UnknownProperty_Exception) { }; } }

    }
}
