/*
 * Declares the typed wrappers of the report object model, all built on DomItem: property groups,
 * objects of the Objects collection, report-container sub-items and table lines. It also declares
 * marker interfaces, design-time attributes, an editor, a converter and exception types. Most
 * wrappers have an internal constructor that wraps an existing item and so addresses that item's
 * handle, and a public constructor that creates a new engine object through a collection and then
 * configures it. Typed properties are thin GetProperty/SetProperty calls using the engine name.
 * Nested objects and collections are rebuilt from GetObject on every access.
 */
namespace evrilix.Reporting.Dom
{
    using System;
    using System.ComponentModel;

    // Object-model classes that the other DOM classes construct over a sub-object (new X(GetObject("…"))).

    public class PropertyAnimation : DomItem { internal PropertyAnimation() { } internal PropertyAnimation(DomItem item) : base(item) { } }
    /// <summary>
    /// The parameterless constructors leave handle zero and ghost mode off, while the item
    /// constructors go through DomItem(item) and so take item's handle and owner, and its ghost
    /// state when item is ghost.
    /// </summary>
    public class PropertyDrawingContents : DomItem { internal PropertyDrawingContents() { } internal PropertyDrawingContents(DomItem item) : base(item) { } }
    public class PropertyEPC : DomItem { internal PropertyEPC() { } internal PropertyEPC(DomItem item) : base(item) { } }
    public class PropertyFilling : DomItem { internal PropertyFilling() { } internal PropertyFilling(DomItem item) : base(item) { } }
    public class PropertyFillingExt : DomItem { internal PropertyFillingExt() { } internal PropertyFillingExt(DomItem item) : base(item) { } }
    public class PropertyFillingWithBitmap : DomItem { internal PropertyFillingWithBitmap() { } internal PropertyFillingWithBitmap(DomItem item) : base(item) { } }
    public class PropertyFixedBarOptions : DomItem { internal PropertyFixedBarOptions() { } internal PropertyFixedBarOptions(DomItem item) : base(item) { } }
    public class PropertyFontExt : DomItem
    {
        internal PropertyFontExt() { }
        internal PropertyFontExt(DomItem item) : base(item) { }
        /// <summary>
        /// Each accessor passes the engine property name unchanged; reads use the overload that
        /// passes throwException true to LlCore outside ghost mode, while a ghost font reads an
        /// unset face name as an empty string.
        /// </summary>
        public string FaceName { get { return GetProperty("FaceName"); } set { SetProperty("FaceName", value); } }
        public string Size { get { return GetProperty("Size"); } set { SetProperty("Size", value); } }
        public string Bold { get { return GetProperty("Bold"); } set { SetProperty("Bold", value); } }
        public string Color { get { return GetProperty("Color"); } set { SetProperty("Color", value); } }
    }
    public class PropertyFrame : DomItem { internal PropertyFrame() { } internal PropertyFrame(DomItem item) : base(item) { } }
    public class PropertyFrameExt : DomItem { internal PropertyFrameExt() { } internal PropertyFrameExt(DomItem item) : base(item) { } }
    public class PropertyLine : DomItem { internal PropertyLine() { } internal PropertyLine(DomItem item) : base(item) { } }
    public class PropertyMatchDevicePixel : DomItem { internal PropertyMatchDevicePixel() { } internal PropertyMatchDevicePixel(DomItem item) : base(item) { } }
    public class PropertyParagraphWrapping : DomItem { internal PropertyParagraphWrapping() { } internal PropertyParagraphWrapping(DomItem item) : base(item) { } }
    public class PropertyPremiumAdress : DomItem { internal PropertyPremiumAdress() { } internal PropertyPremiumAdress(DomItem item) : base(item) { } }
    public class PropertyReadOnlySize : DomItem { internal PropertyReadOnlySize() { } internal PropertyReadOnlySize(DomItem item) : base(item) { } }
    public class PropertyRect : DomItem
    {
        internal PropertyRect() { }
        internal PropertyRect(DomItem item) : base(item) { }
        /// <summary>
        /// Geometry values travel as the strings stored; nothing is converted here, e.g. setting
        /// Width to "5000" writes the text 5000.
        /// </summary>
        public string Left { get { return GetProperty("Left"); } set { SetProperty("Left", value); } }
        public string Top { get { return GetProperty("Top"); } set { SetProperty("Top", value); } }
        public string Width { get { return GetProperty("Width"); } set { SetProperty("Width", value); } }
        public string Height { get { return GetProperty("Height"); } set { SetProperty("Height", value); } }
    }
    public class PropertyRectangleFrame : DomItem { internal PropertyRectangleFrame() { } internal PropertyRectangleFrame(DomItem item) : base(item) { } }
    public class PropertyRelativeRadiusOfParallelPart : DomItem { internal PropertyRelativeRadiusOfParallelPart() { } internal PropertyRelativeRadiusOfParallelPart(DomItem item) : base(item) { } }
    public class PropertyRtfSource : DomItem { internal PropertyRtfSource() { } internal PropertyRtfSource(DomItem item) : base(item) { } }
    public class PropertyShadow : DomItem { internal PropertyShadow() { } internal PropertyShadow(DomItem item) : base(item) { } }
    public class PropertySize : DomItem { internal PropertySize() { } internal PropertySize(DomItem item) : base(item) { } }
    public class PropertyXhtmlAnimation : DomItem { internal PropertyXhtmlAnimation() { } internal PropertyXhtmlAnimation(DomItem item) : base(item) { } }
    public class PropertyDrawingFileInfo : DomItem
    {
        internal PropertyDrawingFileInfo() { }
        internal PropertyDrawingFileInfo(DomItem item) : base(item) { }
        /// <summary>
        /// The name maps one-to-one to the engine property FileName.
        /// </summary>
        public string FileName { get { return GetProperty("FileName"); } set { SetProperty("FileName", value); } }
    }

    /// <summary>
    /// Each table-field barcode source hands item straight down the chain to PropertyBarcodeSource;
    /// the classes differ only in their type.
    /// </summary>
    public class PropertyTableFieldBarCodeSource : PropertyBarcodeSource { internal PropertyTableFieldBarCodeSource() { } internal PropertyTableFieldBarCodeSource(DomItem item) : base(item) { } }
    public class PropertyTableFieldAztecBarcodeSource : PropertyTableFieldBarCodeSource { internal PropertyTableFieldAztecBarcodeSource() { } internal PropertyTableFieldAztecBarcodeSource(DomItem item) : base(item) { } }
    public class PropertyTableFieldCodablockFBarcodeSource : PropertyTableFieldBarCodeSource { internal PropertyTableFieldCodablockFBarcodeSource() { } internal PropertyTableFieldCodablockFBarcodeSource(DomItem item) : base(item) { } }
    public class PropertyTableFieldDatamatrixBarcodeSource : PropertyTableFieldBarCodeSource { internal PropertyTableFieldDatamatrixBarcodeSource() { } internal PropertyTableFieldDatamatrixBarcodeSource(DomItem item) : base(item) { } }
    public class PropertyTableFieldMaxicodeBarcodeSource : PropertyTableFieldBarCodeSource { internal PropertyTableFieldMaxicodeBarcodeSource() { } internal PropertyTableFieldMaxicodeBarcodeSource(DomItem item) : base(item) { } }
    public class PropertyTableFieldMaxicodeUPSBarcodeSource : PropertyTableFieldBarCodeSource { internal PropertyTableFieldMaxicodeUPSBarcodeSource() { } internal PropertyTableFieldMaxicodeUPSBarcodeSource(DomItem item) : base(item) { } }
    public class PropertyTableFieldMicroPDF417BarcodeSource : PropertyTableFieldBarCodeSource { internal PropertyTableFieldMicroPDF417BarcodeSource() { } internal PropertyTableFieldMicroPDF417BarcodeSource(DomItem item) : base(item) { } }
    public class PropertyTableFieldPDF417BarcodeSource : PropertyTableFieldBarCodeSource { internal PropertyTableFieldPDF417BarcodeSource() { } internal PropertyTableFieldPDF417BarcodeSource(DomItem item) : base(item) { } }
    public class PropertyTableFieldQRBarcodeSource : PropertyTableFieldBarCodeSource { internal PropertyTableFieldQRBarcodeSource() { } internal PropertyTableFieldQRBarcodeSource(DomItem item) : base(item) { } }

    // Object kinds of the Objects collection: (item) wraps an existing object, (collection[, index]) adds a new one.
    public class ObjectCheckbox : ObjectBase
    {
        /// <summary>
        /// Wraps an existing LLX object and sets no ObjectTypeLLX value, leaving the engine's value
        /// as it is.
        /// </summary>
        internal ObjectCheckbox(DomItem item) : base("LLX", item) { }
        /// <summary>
        /// Appending form: the position is the collection's current Count, so a collection holding
        /// 3 objects gets the checkbox at position 3.
        /// </summary>
        public ObjectCheckbox(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) { }
        /// <summary>
        /// The LLX subtype is written only after the base constructor has run; ObjectHtml and
        /// ExtensionObject use the same LLX type string and differ from this class by the
        /// ObjectTypeLLX value.
        /// </summary>
        public ObjectCheckbox(CollectionObjectBases objectCollection, int index) : base("LLX", objectCollection, index) { SetProperty("ObjectTypeLLX", "LLCheckbox"); }
    }
    public class ObjectCrosstab : ObjectBase
    {
        internal ObjectCrosstab(DomItem item) : base("Crosstab", item) { }
        public ObjectCrosstab(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) { }
        /// <summary>
        /// Created with no further setup, unlike Chart and Gauge.
        /// </summary>
        public ObjectCrosstab(CollectionObjectBases objectCollection, int index) : base("Crosstab", objectCollection, index) { }
    }
    public class ObjectDataGraphic : ObjectBase
    {
        internal ObjectDataGraphic(DomItem item) : base("DataGraphic", item) { }
        public ObjectDataGraphic(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) { }
        public ObjectDataGraphic(CollectionObjectBases objectCollection, int index) : base("DataGraphic", objectCollection, index) { }
    }
    public class ObjectHtml : ObjectBase
    {
        internal ObjectHtml(DomItem item) : base("LLX", item) { }
        public ObjectHtml(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) { }
        /// <summary>
        /// Same order as ObjectCheckbox: create through the base constructor, then set the HTML
        /// subtype value.
        /// </summary>
        public ObjectHtml(CollectionObjectBases objectCollection, int index) : base("LLX", objectCollection, index) { SetProperty("ObjectTypeLLX", "LlHTMLObject"); }
    }
    public class ObjectPdf : ObjectBase
    {
        internal ObjectPdf(DomItem item) : base("PDF", item) { }
        public ObjectPdf(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) { }
        public ObjectPdf(CollectionObjectBases objectCollection, int index) : base("PDF", objectCollection, index) { }
        /// <summary>
        /// Each read builds a new wrapper over the Definition sub-object through the non-throwing
        /// GetObject; outside ghost mode, writes through any such wrapper reach the same engine
        /// object.
        /// </summary>
        public PropertyPdfDefinition Definition => new PropertyPdfDefinition(GetObject("Definition"));
    }
    public class ObjectReportContainer : ObjectBase
    {
        /// <summary>
        /// Every access builds a fresh CollectionSubItemBases over the SubItems sub-object and runs
        /// InitializeList before returning it.
        /// </summary>
        public CollectionSubItemBases SubItems { get { var c = new CollectionSubItemBases(GetObject("SubItems")); c.InitializeList(); return c; } }
        internal ObjectReportContainer(DomItem item) : base("ReportContainer", item) { }
        public ObjectReportContainer(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) { }
        public ObjectReportContainer(CollectionObjectBases objectCollection, int index) : base("ReportContainer", objectCollection, index) { }
    }
    public class ObjectTemplate : ObjectBase
    {
        internal ObjectTemplate(DomItem item) : base("Template", item) { }
        public ObjectTemplate(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) { }
        public ObjectTemplate(CollectionObjectBases objectCollection, int index) : base("Template", objectCollection, index) { }
    }
    public class ObjectChart : ObjectBase
    {
        internal ObjectChart(DomItem item) : base("Chart", item) { }
        /// <summary>
        /// chartType is forwarded to the indexed constructor, with the current Count as the
        /// position.
        /// </summary>
        public ObjectChart(LlChartType chartType, CollectionObjectBases objectCollection) : this(chartType, objectCollection, objectCollection.Count) { }
        public ObjectChart(LlChartType chartType, CollectionObjectBases objectCollection, int index) : base("Chart", objectCollection, index)
        {
            // Runs after the base constructor has created the chart, so Definition resolves
            // against the new object before Helper adjusts it for chartType.
            Helper.AdjustChartDefinitionSettings(chartType, Definition);
        }
        public PropertyChartDefinition Definition => new PropertyChartDefinition(GetObject("Definition"));
    }
    public class ObjectGauge : ObjectBase
    {
        /// <summary>
        /// Wrapping an existing gauge applies no gauge type.
        /// </summary>
        internal ObjectGauge(DomItem item) : base("Gauge", item) { }
        public ObjectGauge(LlDomGaugeType gaugeType, CollectionObjectBases objectCollection) : this(gaugeType, objectCollection, objectCollection.Count) { }
        public ObjectGauge(LlDomGaugeType gaugeType, CollectionObjectBases objectCollection, int index) : base("Gauge", objectCollection, index)
        {
            // Same order as the chart: create the object first, then let Helper adjust its
            // Definition for gaugeType.
            Helper.AdjustGaugeDefinitionSettings(gaugeType, Definition);
        }
        public PropertyGaugeDefinition Definition => new PropertyGaugeDefinition(GetObject("Definition"));
    }
    /// <summary>An object of a designer extension (LLX), e.g. a DesignerObject of the host.</summary>
    public class ExtensionObject : ObjectBase
    {
        /// <summary>
        /// The object type comes from the caller, so any type string can be wrapped here.
        /// </summary>
        internal ExtensionObject(string objectType, DomItem item) : base(objectType, item) { }
        /// <summary>
        /// Always appends at Count; no indexed form exists.
        /// </summary>
        public ExtensionObject(string extensionName, CollectionObjectBases objectCollection) : base("LLX", objectCollection, objectCollection.Count)
        {
            // extensionName becomes the ObjectTypeLLX value that names the extension's object
            // kind.
            SetProperty("ObjectTypeLLX", extensionName);
        }
    }
}

namespace evrilix.Reporting.Dom
{
    using System;
    /// <summary>Base of the report container's sub-items (tables, charts, crosstabs…).</summary>
    public class SubItemCore : DomItem
    {
        internal SubItemCore(string objectType, DomItem item) : base(item)
        {
            // Null or empty objectType keeps what base(item) set: the ghost parent's type for a
            // same-handle ghost wrapper, or null otherwise.
            if (!string.IsNullOrEmpty(objectType)) InternalObjectType = objectType;
        }

        /// <summary>
        /// Runs the parameterless DomItem constructor, so ghost mode is off; collection.NewItem
        /// creates the engine object at index, whose handle and owner are taken over before this
        /// wrapper is inserted at the same index.
        /// </summary>
        protected SubItemCore(string objectType, CollectionSubItemCoreBase collection, int index)
        {
            DomItem item = collection.NewItem(index, objectType);
            domHandle = item.Handle;
            SetParentComponent(item.Parent);
            InternalObjectType = objectType;
            collection.Insert(index, this);
        }

        public string Name { get { return GetProperty("Name"); } set { SetProperty("Name", value); } }
        public string ObjectType { get { return GetProperty("ObjectType"); } }
    }

    public class SubItemBase : SubItemCore
    {
        internal SubItemBase(string objectType, DomItem item) : base(objectType, item) { }
        protected SubItemBase(string objectType, CollectionSubItemCoreBase collection, int index) : base(objectType, collection, index) { }
    }

    public class SubItemTableBase : SubItemBase
    {
        /// <summary>
        /// Wrapped tables are typed Table whichever table class wraps them.
        /// </summary>
        internal SubItemTableBase(DomItem item) : base("Table", item) { }
        protected SubItemTableBase(string objectType, CollectionSubItemCoreBase collection, int index) : base(objectType, collection, index) { }
        public string TableId { get { return GetProperty("TableId"); } set { SetProperty("TableId", value); } }
    }

    public class SubItemTable : SubItemTableBase
    {
        internal SubItemTable(DomItem item) : base(item) { }
        /// <summary>
        /// Appends at the collection's Count with engine type Table.
        /// </summary>
        public SubItemTable(CollectionSubItemCoreBase collection) : base("Table", collection, collection.Count) { }
        public PropertyTableLines Lines => new PropertyTableLines(GetObject("Lines"));
        /// <summary>The sub-tables of the table: printed under each of its rows, with the rows of the relation's child table.</summary>
        public CollectionSubItemBases SubItems { get { var c = new CollectionSubItemBases(GetObject("SubItems")); c.InitializeList(); return c; } }
    }

    public class SubItemStaticTable : SubItemTableBase
    {
        internal SubItemStaticTable(DomItem item) : base(item) { }
        /// <summary>
        /// A static table is created as an ordinary Table and marked by TableId after creation; the
        /// internal wrapping constructor sets no TableId.
        /// </summary>
        public SubItemStaticTable(CollectionSubItemCoreBase collection) : base("Table", collection, collection.Count) { TableId = "LLStaticTable"; }
    }

    public class SubItemChart : SubItemBase
    {
        internal SubItemChart(DomItem item) : base("Chart", item) { }
        public SubItemChart(LlChartType chartType, CollectionSubItemCoreBase collection) : base("Chart", collection, collection.Count)
        {
            // Definition exists only once the base constructor has created the chart, so the
            // adjustment follows it.
            Helper.AdjustChartDefinitionSettings(chartType, Definition);
        }
        public PropertyChartDefinition Definition => new PropertyChartDefinition(GetObject("Definition"));
    }

    public class SubItemCrosstab : SubItemBase
    {
        internal SubItemCrosstab(DomItem item) : base("Crosstab", item) { }
        /// <summary>
        /// Created with type Crosstab at the end of the collection, with no further setup.
        /// </summary>
        public SubItemCrosstab(CollectionSubItemCoreBase collection) : base("Crosstab", collection, collection.Count) { }
    }

    public class SubItemGanttChart : SubItemBase
    {
        internal SubItemGanttChart(DomItem item) : base("GanttChart", item) { }
        /// <summary>
        /// Same append-only creation as the other sub-items, with type GanttChart.
        /// </summary>
        public SubItemGanttChart(CollectionSubItemCoreBase collection) : base("GanttChart", collection, collection.Count) { }
    }

    public class SubItemSubReport : SubItemBase
    {
        internal SubItemSubReport(DomItem item) : base("SubReport", item) { }
        public SubItemSubReport(CollectionSubItemCoreBase collection) : base("SubReport", collection, collection.Count) { }
    }

    /// <summary>Base of the lines of a table (header, data, footer, group lines).</summary>
    public class TableLineBase : DomItem
    {
        /// <summary>
        /// Wraps an existing line; InternalObjectType stays unset unless item is a ghost wrapper of
        /// the same handle.
        /// </summary>
        internal TableLineBase(DomItem item) : base(item) { }

        /// <summary>
        /// Creates the engine line at the collection's current Count, e.g. position 2 when two
        /// lines exist, takes over its handle and owner, then registers this wrapper with Add.
        /// </summary>
        protected TableLineBase(string objectType, CollectionTableLinesBase collection)
        {
            DomItem item = collection.NewItem(collection.Count, objectType);
            domHandle = item.Handle;
            SetParentComponent(item.Parent);
            InternalObjectType = objectType;
            collection.Add(this);
        }

        public string Name { get { return GetProperty("Name"); } set { SetProperty("Name", value); } }

        /// <summary>
        /// Each access wraps the Fields sub-object anew and calls InitializeList before returning
        /// it.
        /// </summary>
        public CollectionTableFieldBases Fields { get { var c = new CollectionTableFieldBases(GetObject("Fields")); c.InitializeList(); return c; } }
    }

    /// <summary>
    /// All five line kinds create an engine object of type Line; the type of the collection
    /// parameter decides which list the line joins.
    /// </summary>
    public class TableLineData : TableLineBase { internal TableLineData(DomItem item) : base(item) { } public TableLineData(CollectionTableLinesData c) : base("Line", c) { } }
    public class TableLineHeader : TableLineBase { internal TableLineHeader(DomItem item) : base(item) { } public TableLineHeader(CollectionTableLinesHeader c) : base("Line", c) { } }
    public class TableLineFooter : TableLineBase { internal TableLineFooter(DomItem item) : base(item) { } public TableLineFooter(CollectionTableLinesFooter c) : base("Line", c) { } }
    public class TableLineGroupHeader : TableLineBase { internal TableLineGroupHeader(DomItem item) : base(item) { } public TableLineGroupHeader(CollectionTableLinesGroupHeader c) : base("Line", c) { } }
    public class TableLineGroupFooter : TableLineBase { internal TableLineGroupFooter(DomItem item) : base(item) { } public TableLineGroupFooter(CollectionTableLinesGroupFooter c) : base("Line", c) { } }

    /// <summary>A collection of object-model entities (cast target of collection-valued properties).</summary>
    public class DomEntityCollection : DomItem
    {
        /// <summary>
        /// Wraps item's own handle.
        /// </summary>
        internal DomEntityCollection(DomItem item) : base(item) { }
        /// <summary>
        /// Used by DomItem.Child for sub-object handles; owner always follows item, and ghost state
        /// follows only when handle equals item's handle.
        /// </summary>
        internal DomEntityCollection(DomItem item, IntPtr handle) : base(item, handle) { }
    }

    /// <summary>
    /// Marker interfaces with no members.
    /// </summary>
    public interface IDomItemWithOutputFormatter { }
    public interface IDomItemWithConditionalFormatter { }

    /// <summary>Marks a property of the object model, with its default value.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Class, AllowMultiple = false)]
    public sealed class LLPropAttribute : Attribute { public object DefaultValue { get; set; } }

    /// <summary>Marks an object-model property or object as read-only.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Class)]
    public sealed class LLReadOnlyDomAttribute : Attribute { }

    /// <summary>
    /// May appear at most once per property or class, since AllowMultiple keeps its default of
    /// false.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Class)]
    public sealed class LLReadOnlyPropAttribute : Attribute { }

    /// <summary>Type converter of object-model properties (design time).</summary>
    public class LLPropertyCorrectPropertyConverter : System.ComponentModel.ExpandableObjectConverter { }

    /// <summary>Collection editor of object-model collections (design time).</summary>
    public class CollectionBaseEditor : System.ComponentModel.Design.CollectionEditor { public CollectionBaseEditor(Type type) : base(type) { } }

    /// <summary>
    /// The parameterless constructors pass an empty message to ListLabelException.
    /// </summary>
    public class LL_Bad_Objecttype_Exception : ListLabelException { public LL_Bad_Objecttype_Exception() : base("") { } public LL_Bad_Objecttype_Exception(string message) : base(message) { } }
    public class LL_Unknown_Exception : ListLabelException { public LL_Unknown_Exception() : base("") { } public LL_Unknown_Exception(string message) : base(message) { } }
}
