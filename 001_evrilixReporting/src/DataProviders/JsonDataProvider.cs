/*
 * Presents JSON data as related tables. The JSON comes from a string, from a reader, or from a
 * path or URL that is read through the options' file provider when FileLocation is set. Init runs
 * lazily on access to tables or relations. It gives the parameter binder the root table name,
 * FileLocation and the stored path, and then calls InitDom. BuildDom inspects the first record at
 * each level; nested objects that cannot be flattened and non-empty nested arrays become child
 * tables, linked by uniquely named relations. Changing FileLocation reloads the data, flags the
 * tables for refresh and makes the next access rebuild everything.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ComponentModel;
using System.Security.Permissions;
using System.Collections.ObjectModel;
namespace evrilix.Reporting.DataProviders {
  /// <summary>
  /// A default file provider is created on first read if none was assigned.
  /// </summary>
  public class JsonDataProviderOptions {
    NetworkFileProvider _fileProvider;
    public NetworkFileProvider FileProvider {
      get {
        if (_fileProvider == null) {
          _fileProvider = new NetworkFileProvider();
        }
        return _fileProvider;
      }
      set {
        _fileProvider = value;
      }
    }
  }
  [Serializable]
  public class JsonDataProvider : IDataProvider, ISerializable, ISupportsParameters, ISupportsLogger {
    JsonDataProviderOptions _options;

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public bool SupportsAnyBaseTable {
      get {
        return false;
      }
    }
    /// <summary>
    /// _initialized stops repeated rebuilds. _initializing is true only while Init runs, so a
    /// FileLocation change made during Init does not reset the built state.
    /// </summary>
    bool _initialized = false;
    bool _initializing = false;
    protected List<ITable> TableList { get; private set; } = new List<ITable>();
    protected List<ITableRelation> RelationList { get; private set; } = new List<ITableRelation>();
    /// <summary>
    /// Maps a renamed table back to the JSON key it came from; for example, "Items1" maps to
    /// "Items".
    /// </summary>
    protected internal Dictionary<string, string> AliasDictionary { get; private set; } = new Dictionary<string, string>();
    protected JsonDataProviderOptions Options {
      get {
        return _options;
      }
    }

    protected JsonData Data { get; private set; }

    public string RootTableName { get; set; }
    public string ArrayValueName { get; set; }
    public bool FlattenStructure { get; set; }

    public JsonDataProvider(string json) : this(JsonMapper.ToObject(json)) {

    }

    public JsonDataProvider(System.IO.TextReader reader) : this(JsonMapper.ToObject(reader)) {
      // The reader is closed once the JSON has been parsed.
      reader.Close();

    }

    /// <summary>
    /// Data starts as null and is loaded only when FileLocation receives a value.
    /// </summary>
    public JsonDataProvider(string filePathOrUrl, JsonDataProviderOptions options) : this((JsonData)null) {
      _options = options;
      _filePathOrUrl = filePathOrUrl;
    }


    /// <summary>
    /// The defaults are root table "Table", wrapper key "ArrayValue" for a root array, and
    /// flattening turned on.
    /// </summary>
    private JsonDataProvider(JsonData data) {
      this.RootTableName = "Table";
      this.ArrayValueName = "ArrayValue";
      this.FlattenStructure = true;
      this.Data = data;
      _parameterBinder = new DefaultParameterBinder(this);
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public ReadOnlyCollection<ITable> Tables {
      get {
        Init();
        return TableList.AsReadOnly();
      }
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public ReadOnlyCollection<ITableRelation> Relations {
      get {
        Init();
        return RelationList.AsReadOnly();
      }
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public ITable GetTable(string tableName) {
      Init();
      // Returns the first table whose name matches exactly (case-sensitive), or null if none does.
      foreach (ITable t in this.Tables) {
        if (t.TableName == tableName) {
          return t;
        }
      }
      return null;
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public ITableRelation GetRelation(string relationName) {
      // Init is not called here directly, because the Relations getter calls it.
      foreach (ITableRelation r in this.Relations) {
        if (r.RelationName == relationName) {
          return r;
        }
      }
      return null;
    }

    protected internal ILlLogger Logger {
      get {
        return _logger ?? LoggingHelper.LlCoreDebugOutputLogger;
      }
    }

    public void SetLogger(ILlLogger logger, bool overrideExisting) {
      if (_logger == null || overrideExisting) {
        _logger = logger;
      }
    }

    ILlLogger _logger;
    string _filePathOrUrl;

    string _fileLocation;
    protected string FileLocation {
      get {
        return _fileLocation;
      }
      set {
        // Assigning the same location again does nothing, so the file is not read twice.
        if (_fileLocation == value) { return; }
        _fileLocation = value;
        Data = JsonMapper.ToObject(Options.FileProvider.ReadAsString(_fileLocation));        
        // Outside Init, the existing tables are flagged for refresh and _initialized is cleared,
        // so the next access rebuilds tables and relations from the new data.
        if (!_initializing) {
          foreach (var item in this.Tables) {
            if (item is IVolatileTable vol) {
              vol.NeedsRefresh = true;
            }
          }
          _initialized = false;
        }
      }
    }
    readonly DefaultParameterBinder _parameterBinder;
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public IParameterBinder ParameterBinder {
      get { return _parameterBinder; }
    }
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public bool IsParametrized {
      get {
        return _parameterBinder != null && _parameterBinder.HasBindings;
      }
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public void RefreshParametersForTable(string tableName) {
    }

    /// <summary>
    /// Reads the fields that GetObjectData writes at version 1. An empty Data string becomes null
    /// data, and a stored path gets new default options, because options are not serialized.
    /// </summary>
    protected JsonDataProvider(SerializationInfo info, StreamingContext context) {
      int serializedVersion = info.GetInt32("JsonDataProvider.Version");
      if (serializedVersion >= 1) {
        string jsonString = info.GetString("Data");
        if (!string.IsNullOrEmpty(jsonString)) {
          this.Data = JsonMapper.ToObject(jsonString);
        }
        else {
          this.Data = null;
        }
        RootTableName = info.GetString("RootTableName");
        ArrayValueName = info.GetString("ArrayValueName");
        FlattenStructure = info.GetBoolean("FlattenStructure");
        string filePathOrUrl = info.GetString("FilePathOrUrl");
        if (!string.IsNullOrEmpty(filePathOrUrl)) {
          _filePathOrUrl = filePathOrUrl;
          _options = new JsonDataProviderOptions();
        }
      }

      _parameterBinder = new DefaultParameterBinder(this);

    }

    [SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter = true)]
    public void GetObjectData(SerializationInfo info, StreamingContext context) {
      info.AddValue("JsonDataProvider.Version", 1);
      info.AddValue("Data", this.Data?.ToJson());
      info.AddValue("RootTableName", RootTableName);
      info.AddValue("ArrayValueName", ArrayValueName);
      info.AddValue("FlattenStructure", FlattenStructure);
      info.AddValue("FilePathOrUrl", _filePathOrUrl);
    }

    private void Init() {
      try {
        _initializing = true;        
        // The finally block resets _initializing even on this early return or when InitDom throws.
        if (_initialized) { return; }
        _initialized = true;
        // The lists and aliases are cleared first because a rebuild after a FileLocation change
        // starts from an empty model.
        this.TableList.Clear();
        this.RelationList.Clear();
        this.AliasDictionary.Clear();        
        // The binding is made only once; later rebuilds keep the existing binding.
        if (!_parameterBinder.HasBindings) {
          _parameterBinder.BindProperty(RootTableName, this, nameof(FileLocation), _filePathOrUrl);
        }
        InitDom();
       }
      finally {
        _initializing = false;
      }
    }

    protected virtual void InitDom() {
      // A root array is wrapped in an object under ArrayValueName. For example, [1,2] becomes
      // {"ArrayValue":[1,2]}, so the root table counts one row and the array becomes its child
      // table named ArrayValue.
      if (Data.IsObject) {
        this.BuildDom(Data, RootTableName);
      }
      else if (Data.IsArray && Data.Count > 0) {
        JsonData o = new JsonData();
        o[ArrayValueName] = Data;
        this.BuildDom(o, RootTableName);
      }
      else {
        throw new LL_BadDatabaseStructure_Exception("JSON data needs to be an object or non-empty array on the root level.");
      }
    }

    /// <summary>
    /// Tries "Parent2Child" first, then appends 1, 2 and so on until the name is free. For example,
    /// Table and Items give "Table2Items", and then "Table2Items1".
    /// </summary>
    protected string GetUniqueRelationName(string parentTableName, string childTableName) {
      string baseName = parentTableName + "2" + childTableName;
      if (this.GetRelation(baseName) == null) {
        return baseName;
      }
      int i = 1;
      string format = baseName + "{0}";
      do {
        baseName = string.Format(format, i);
        i++;
      } while (this.GetRelation(baseName) != null);
      return baseName;
    }
    /// <summary>
    /// A free name is returned unchanged. Otherwise numbers from 1 are appended and the alias is
    /// recorded; for example, a second "Items" becomes "Items1". These lookups run during Init,
    /// while _initialized is already true.
    /// </summary>
    protected string GetUniqueTableName(string tableName) {
      if (this.GetTable(tableName) == null) { return tableName; }

      int i = 1;
      string tempTableName = tableName;
      string format = tableName + "{0}";
      do {
        tableName = string.Format(format, i);
        i++;
      } while (this.GetTable(tableName) != null);
      AliasDictionary.Add(tableName, tempTableName);
      return tableName;
    }

    /// <summary>
    /// An object can be inlined into its parent table only when flattening is on and no non-null
    /// value inside it, at any depth, is an array. For example, {"a":{"b":1}} can be flattened, but
    /// {"a":{"b":[1]}} cannot.
    /// </summary>
    protected internal bool IsFlattableR(JsonData data) {
      if (!FlattenStructure) {
        return false;
      }
      if (data.IsArray && data.Count > 0) {
        foreach (JsonData o in data) {
          if (!this.IsFlattableR(o)) {
            return false;
          }
        }
      }
      foreach (KeyValuePair<string, JsonData> kv in data) {
        if (kv.Value != null) {
          //handle directly nested arrays
          if (kv.Value.IsArray) {
            return false;

          }
          if (kv.Value.IsObject && !this.IsFlattableR(kv.Value)) {
            return false;
          }
        }
      }
      return true;
    }
    /// <summary>
    /// Only the first record of an array is inspected for nested structure, so keys that appear
    /// only in later records create no tables.
    /// </summary>
    protected void BuildDom(JsonData data, string tableName) {
      var jsonTable = new JsonTable(tableName, data, this);      
      TableList.Add(jsonTable);
      JsonData firstDataSet;
      if (data.IsArray && data.Count > 0) {
        firstDataSet = data[0];
      }
      else {
        firstDataSet = data;
      }
      if (firstDataSet.IsObject) {
        foreach (object kn in ((System.Collections.IDictionary)firstDataSet).Keys) {
          string viewFieldName = kn.ToString();
          if (firstDataSet[viewFieldName] != null) {
            if (firstDataSet[viewFieldName].IsObject) {
              // directly nested JSON object within row => inline into same table if possible, otherwise add a separate table and use a relation to connect
              if (!this.IsFlattableR(firstDataSet[viewFieldName])) {
                string currentTableName = this.GetUniqueTableName(viewFieldName);
                JsonTableRelation r = new JsonTableRelation(this.GetUniqueRelationName(tableName, currentTableName), tableName, currentTableName);
                this.RelationList.Add(r);
                this.BuildDom(firstDataSet[viewFieldName], currentTableName);
              }
            }
            else if (firstDataSet[viewFieldName].IsArray && firstDataSet[viewFieldName].Count > 0) {
              // directly nested JSON array within row => add a separate table and use a relation to connect
              string currentTableName = this.GetUniqueTableName(viewFieldName);
              JsonTableRelation r = new JsonTableRelation(this.GetUniqueRelationName(tableName, currentTableName), tableName, currentTableName);
              this.RelationList.Add(r);
              this.BuildDom(firstDataSet[viewFieldName], currentTableName);
            }
          }
        }
      }
      else if (firstDataSet.IsArray && data.IsArray) {
        // nested arrays - add a separate table for each item in the JSON array
        foreach (JsonData o in data) {
          // Each inner array becomes its own table, named from tableName with a number (Table1,
          // Table2 and so on), and each is linked from tableName.
          string currentTableName = this.GetUniqueTableName(tableName);
          JsonTableRelation r = new JsonTableRelation(this.GetUniqueRelationName(tableName, currentTableName), tableName, currentTableName);
          this.RelationList.Add(r);
          this.BuildDom(o, currentTableName);
        }
      }
    }

  }
}
