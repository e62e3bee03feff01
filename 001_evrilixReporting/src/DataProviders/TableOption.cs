/*
 * Option keys for SetOption and GetOption. The values are not consecutive and cross COM as
 * integers, so keep the numbers unchanged when adding members.
 */
namespace evrilix.Reporting.DataProviders
{
    public enum TableOption
    {
        SchemaRowUsage = 2,
        FilterIsTemporary = 4,
        QueryIsDistinct = 5,
        SupportedAs1to1Relation = 6,
        MaximumRecordCount = 7,
        IsForInfoQuery = 8,
        ServerTableNeedRefresh = 1000,
    }
}
