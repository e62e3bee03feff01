using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace evrilix.Reporting.DataProviders
{

	/// <summary>
	/// Represents a data-provider that loads an Excel Workbook as a table with multiple rows. 
  /// </summary>
  [Serializable]
	public sealed class XlsDataProvider : IDataProvider, ISerializable, IFileList, IDisposable, ISupportsParameters
	{
		bool _initialized = false;
		bool _disposed = false;
		ReadOnlyCollection<ITable> _tables;

    /// <summary>
    /// The path of the Xls file on disk. Must not be null or empty, and the file must exist. 
    /// </summary>
    public string FileName 
    {
			get 
			{
				return _fileName;
			}
			set 
      {
        if (_fileName == value)
          return;
        _fileName = value;
        if (_provideFileCallback != null)
          _fileName = _provideFileCallback(_fileName);
        foreach (ITable table in ((IDataProvider)this).Tables)
        {
          IVolatileTable volatileTable = table as IVolatileTable;
          if (volatileTable != null)
            volatileTable.NeedsRefresh = true;
        }
        _initialized = false;
			}
		}

    /// <summary>
    /// If true, the first row of any table in the file is treated as containing the names of the columns in that table. 
    /// </summary>
    public bool FirstRowContainsColumnNames { get; private set; }

    /// <summary>
    /// If provided, filters all available tables to those whose names are on the provided list. 
    /// </summary>
    public ReadOnlyCollection<string> SheetNames { get; private set; }
    
    ITableRelation IDataProvider.GetRelation(string relationName)
    {
      return null;
    }

    ReadOnlyCollection<ITableRelation> IDataProvider.Relations
    {
      get{return null;}
    }

    bool IDataProvider.SupportsAnyBaseTable
    {
      get{return true;}
    }
    int _jobHandle = -1;
    private string[] GetTableNames(int hJob)
    {

      var tableNamesBuilder = new System.Text.StringBuilder(10000);
      int returnValue = XlsStaticMethods.GetTables(hJob, tableNamesBuilder, tableNamesBuilder.Capacity);
      if (returnValue > 0)
      {
        tableNamesBuilder = new System.Text.StringBuilder(returnValue);
        returnValue = XlsStaticMethods.GetTables(hJob, tableNamesBuilder, returnValue);
      }
      if (returnValue < 0)
        throw new ListLabelException("Could not read table names from XLS. Error code: " + returnValue.ToString());

      return tableNamesBuilder.ToString().Split(new char[] { '\t' }, StringSplitOptions.RemoveEmptyEntries);
    }

    Func<string, string> _provideFileCallback { get; set; }

    /// <summary>
    /// Creates a new instance of the XlsDataProvider class. 
    /// </summary>
    /// <param name="fileName">The full path of the Workbook on disk.
    /// <param name="firstRowContainsColumnNames">If true, the first row of each table is interpreted as the names of the columns of that table.
    /// <param name="sheetNames">Only if provided, filters all available tables to those whose names are on the provided list.
    public XlsDataProvider(string fileName, bool firstRowContainsColumnNames, ReadOnlyCollection<string> sheetNames, Func<string, string> provideFileCallback)
    {
      if (!XlsStaticMethods.AreLoaded())
        throw new FileNotFoundException("The required module for XLS file reading (c?ll??ex.llx) could not be found or loaded.");

      SheetNames = sheetNames ?? new System.Collections.Generic.List<string>().AsReadOnly();
      if (provideFileCallback != null)
        _provideFileCallback = provideFileCallback;

      _parameterBinder = new DefaultParameterBinder(this);
      _parameterBinder.BindProperty(null, this, "FileName", fileName);
      FirstRowContainsColumnNames = firstRowContainsColumnNames;
    }

    /// <summary>
    /// Creates a new instance of the XlsDataProvider class. 
    /// </summary>
    /// <param name="fileName">The full path of the Workbook on disk.
    /// <param name="firstRowContainsColumnNames">If true, the first row of each table is interpreted as the names of the columns of that table.
    /// <param name="sheetNames">Only if provided, filters all available tables to those whose names are on the provided list.
    public XlsDataProvider(string fileName, bool firstRowContainsColumnNames, ReadOnlyCollection<string> sheetNames) : this(fileName, firstRowContainsColumnNames, sheetNames, null)
    {
    }

    /// <summary>
    /// Creates a new instance of the XlsDataProvider class. 
    /// </summary>
    /// <param name="fileName">The full path of the Workbook on disk.
    /// <param name="firstRowContainsColumnNames">If true, the first row of each table is interpreted as the names of the columns of that table.
    public XlsDataProvider(string fileName, bool firstRowContainsColumnNames) : this(fileName, firstRowContainsColumnNames, null)
    {
    }

	  ReadOnlyCollection<ITable> IDataProvider.Tables
	  {
	    get
	    {
	      InitTables();
	      return _tables;
	    }
	  }

		ITable IDataProvider.GetTable(string tableName)
		{
      InitTables();
      foreach (ITable t in ((IDataProvider)this).Tables)
			{
        if (t.TableName == tableName)
          return t;
			}
			return null;
		}

    /// <summary>
    /// Returns a list of all sheet names contained in the workbook, 
    /// in the order they appear in the file.
    /// </summary>
    public ReadOnlyCollection<string> GetSheetNames()
    {
      int hWb = XlsStaticMethods.OpenWorkBook(FileName, FirstRowContainsColumnNames);
      var tableNames = GetTableNames(hWb);
      XlsStaticMethods.CloseWorkbook(hWb);
      return new System.Collections.Generic.List<string>(tableNames).AsReadOnly();
    }

    private void InitTables()
    {
      if (_initialized && !_parameterBinder.ValuesHaveChanged)
        return;

      if (_jobHandle >= 0)
        XlsStaticMethods.CloseWorkbook(_jobHandle);

      _jobHandle = XlsStaticMethods.OpenWorkBook(FileName, FirstRowContainsColumnNames);
      if (_jobHandle < 0)
        throw new ListLabelException(string.Format("Xls Workbook at {0} not found or not accessible.", FileName));

      var tableNames = GetTableNames(_jobHandle);

      var tables = new System.Collections.Generic.List<ITable>(tableNames.Length);
      for (int i = 0; i < tableNames.Length; i++)
      {
        string tableName = tableNames[i];
        if (SheetNames.Count > 0 && !SheetNames.Contains(tableName))
          continue;

        XlsTable table = new XlsTable(tableName, _jobHandle, FirstRowContainsColumnNames);
        if (table.SchemaRow != null)
          tables.Add(table);
      }
      _tables = tables.AsReadOnly();
      _initialized = true;
    }

    public ReadOnlyCollection<string> GetFileList()
    {
      if (string.IsNullOrEmpty(FileName))
        return null;

      return new System.Collections.Generic.List<string> { FileName }.AsReadOnly();
    }

    public void SetFileList(ReadOnlyCollection<string> fileList)
    {
      FileName = fileList[0];
    }

    IParameterBinder ISupportsParameters.ParameterBinder
    {
      get{return _parameterBinder;}
    }

    void ISupportsParameters.RefreshParametersForTable(string tableName)
    {
    }

    bool ISupportsParameters.IsParametrized
    {
      get { return _parameterBinder != null && _parameterBinder.HasBindings; }
    }

    string _fileName;
    readonly DefaultParameterBinder _parameterBinder;

    [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
    public void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("XlsDataProvider.Version", 1);
      info.AddValue("FileName", this.FileName);
      info.AddValue("FirstRowContainsColumnNames", this.FirstRowContainsColumnNames);
      info.AddValue("SheetNames", this.SheetNames);
		}

    private XlsDataProvider(){}
    private XlsDataProvider(SerializationInfo info, StreamingContext context)
    {
      _parameterBinder = new DefaultParameterBinder(this);
      if (info.GetInt32("XlsDataProvider.Version") >= 1)
      {
        FirstRowContainsColumnNames = info.GetBoolean("FirstRowContainsColumnNames");
        SheetNames = (ReadOnlyCollection<string>)info.GetValue("SheetNames", typeof(ReadOnlyCollection<string>));
        FileName = info.GetString("FileName");
      }
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    ~XlsDataProvider()
    {
      Dispose(false);
    }

    private void Dispose(bool disposing)
    {
      if (!_disposed)
      {
        if (disposing)
        {
          if (_jobHandle >= 0)
          {
            XlsStaticMethods.CloseWorkbook(_jobHandle);
            _jobHandle = -1;
          }
        }
        _disposed = true;
      }
    }



  }



}
