/*
 * Represents a button input column. The collection constructors overwrite the "InputObject" type
 * set by the base with "3", while wrappers around existing items and the bare constructor keep the
 * base type.
 */
namespace evrilix.Reporting.Dom
{
    public class TableInputFieldButton : TableInputFieldBase
    {
        internal TableInputFieldButton()
        {
        }

        public TableInputFieldButton(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
            this.InternalObjectType = "3";
        }
        public TableInputFieldButton(CollectionTableFieldBases itemCollection, int index) : base ("InputObject", itemCollection, index)
        {
            // Runs after the base constructor has created and inserted the item, so it replaces
            // the "InputObject" value set there.
            this.InternalObjectType = "3";
        }
        internal TableInputFieldButton(DomItem item) : base("InputObject", item)
        {
        }

        public string Text { get { try { return GetProperty("Text"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("Text", value); } catch (LL_UnknownProperty_Exception) { }; } }
        /// <summary>
        /// Reading wraps the Button object through Helper.SafeButtonActionCast and gives null when
        /// the item has none; the internal setter replaces the whole object.
        /// </summary>
        public PropertyInputButtonActionBase Button { get { try { return Helper.SafeButtonActionCast(new PropertyInputButtonActionBase(GetObject("Button"))); } catch (LL_UnknownProperty_Exception) { return null; } } internal set { ReplaceObject("Button", value); } }
    }
}
