namespace evrilix.Reporting.DataProviders
{
    [System.Diagnostics.DebuggerDisplay("XmlTableRelation '{RelationName}' ({ParentColumnName} <-> {ChildColumnName})")]
    class XmlTableRelation : ITableRelation
    {
        public string RelationName { get; set; }
        public string ParentColumnName { get; set; }
        public string ChildColumnName { get; set; }
        public string ParentTableName { get; set; }
        public string ChildTableName { get; set; }

        /// <summary>
        /// Construct a relation between two tables of a data provider.
        /// </summary>
        public XmlTableRelation(string parentTableName, string childTableName, string relationName)
            
        {
            ParentTableName = parentTableName;
            ChildTableName = childTableName;
            RelationName = relationName;
            // generic columns always use the same name
            ParentColumnName = "__LL__ID";
            ChildColumnName = "__LL__ID";
        }
    }
}
