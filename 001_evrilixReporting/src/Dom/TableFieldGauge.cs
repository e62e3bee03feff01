/*
 * Represents a gauge column in a table. The public constructors create the DOM item in a field
 * collection, then adjust its gauge definition for the requested gauge type; the internal
 * constructor only wraps an existing item.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldGauge : TableFieldBase
    {
        internal TableFieldGauge() : base("Gauge")
        {
        }

        public TableFieldGauge(LlDomGaugeType gaugeType, CollectionTableFieldBases itemCollection, int index) : base("Gauge", itemCollection, index)
        {
            // Runs after the base constructor has attached the new DOM handle, because Definition
            // reads the Definition object of that new item.
            Helper.AdjustGaugeDefinitionSettings(gaugeType, Definition);
        }

        public TableFieldGauge(LlDomGaugeType gaugeType, CollectionTableFieldBases itemCollection) : this(gaugeType, itemCollection, itemCollection.Count)
        {
        }
        internal TableFieldGauge(DomItem item) : base("Gauge", item)
        {
        }

        public PropertyGaugeDefinition Definition => new PropertyGaugeDefinition(GetObject("Definition"));
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
        public string Height { get => GetProperty("Height"); set => SetProperty("Height", value); }
        /// <summary>
        /// Returns an empty string when the property is absent and ignores any write that the item
        /// rejects as unknown.
        /// </summary>
        public string SourceTablePath { get { if (PropertyExists("SourceTablePath")) return GetProperty("SourceTablePath"); else return ""; } set { try { SetProperty("SourceTablePath", value); } catch (LL_UnknownProperty_Exception) { }; } }
    }
}
