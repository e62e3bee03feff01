/*
 * Accepts a parent object reference with no fixed type.
 */
namespace evrilix.Reporting.DataProviders
{
    public interface ISupportsSetParentObject
    {
        void SetParentObject(object parent);
    }
}
