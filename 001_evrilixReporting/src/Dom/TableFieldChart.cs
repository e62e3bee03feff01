/*
 * Represents a chart column in a table. The public constructors create the DOM item in a field
 * collection, then adjust its chart definition for the requested chart type; the internal
 * constructor only wraps an existing item.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldChart : TableFieldBase
    {
        internal TableFieldChart() : base("Chart")
        {
        }

        public TableFieldChart(LlChartType chartType, CollectionTableFieldBases itemCollection, int index) : base("Chart", itemCollection, index)
        {
            // Runs after the base constructor has attached the new DOM handle, because Definition
            // reads the Definition object of that new item.
            Helper.AdjustChartDefinitionSettings(chartType, Definition);
        }

        public TableFieldChart(LlChartType chartType, CollectionTableFieldBases itemCollection) : this(chartType, itemCollection, itemCollection.Count)
        {
        }
        internal TableFieldChart(DomItem item) : base("Chart", item)
        {
        }

        public PropertyChartDefinition Definition => new PropertyChartDefinition(GetObject("Definition"));
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
        public string Height { get => GetProperty("Height"); set => SetProperty("Height", value); }
        /// <summary>
        /// Returns an empty string when the property is absent and ignores any write that the item
        /// rejects as unknown.
        /// </summary>
        public string SourceTablePath { get { if (PropertyExists("SourceTablePath")) return GetProperty("SourceTablePath"); else return ""; } set { try { SetProperty("SourceTablePath", value); } catch (LL_UnknownProperty_Exception) { }; } }
    }
}
