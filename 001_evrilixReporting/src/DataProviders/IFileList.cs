/*
 * Reads a list of file names, or replaces it, as a read-only collection.
 */
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    public interface IFileList
    {
        ReadOnlyCollection<string> GetFileList();
        void SetFileList(ReadOnlyCollection<string> fileList);
    }
}
