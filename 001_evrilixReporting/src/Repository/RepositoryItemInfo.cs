using System.ComponentModel;

namespace evrilix.Reporting.Repository
{
    /// <summary>
    /// Describes the information that can be requested about a repository item
    /// </summary>
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public enum RepositoryItemInfo
    {
        /// <summary>
        /// Defines the repository item timestamp info type 
        /// </summary>
        Timestamp = 1,

        /// <summary>
        /// Defines the repository item "read only" info type (e.g. content cannot be changed) 
        /// </summary>
        ReadOnly,

        /// <summary>
        /// Defines the repository item "BLOB binary data" info type 
        /// </summary>
        BLOBData,

        ThreadedAccess,

        SupportsHierarchy,
    }
}
