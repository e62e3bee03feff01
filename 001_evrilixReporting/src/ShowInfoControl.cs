/*
 * Holds constants only: a backslash-separated key path and two entry names; the struct has no
 * instance data.
 */
namespace evrilix.Reporting
{
    internal struct ShowInfoControl
    {
        public const string baseRegistryKey = "Software\\evrilix\\List & Label\\.NET Component";
        public const string keyListLabel = "ListLabelShowInfoDialog";
        public const string keyListLabelDesigner = "ListLabelDesignerControlShowInfoDialog";
    }
}
