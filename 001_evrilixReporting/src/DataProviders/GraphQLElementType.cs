/*
 * Tells GraphQL object elements apart from query elements.
 */
namespace evrilix.Reporting.DataProviders
{
    public enum GraphQLElementType
    {
        Object = 0,
        Query = 1,
    }
}
