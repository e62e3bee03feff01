using evrilix.Reporting.Wrappers;

using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Net;
using System.Collections.Specialized;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
  internal class ViewInfo
  {
    public string Id { get; set; }
    public string Revision { get; set; }
    public string ViewName { get; set; }
  }

  internal sealed class CouchDbDatabase
  {
    public string ServerUrl { get; private set; }

    public string DatabaseName { get; private set; }

    public string Port { get; set; }

    public int ConnectionTimeout { get; private set; }

    public string Username { get; private set; }

    public string Password { get; private set; }

    public string Domain { get; private set; }

    public CouchDbDatabase(string serverUrl, string databaseName, int connectionTimeout, string username, string password, string domain)
    {
      ServerUrl = serverUrl;
      DatabaseName = databaseName;
      Port = "5984";
      ConnectionTimeout = connectionTimeout;
      Username = username;
      Password = password;
      Domain = domain;
    }

    private NameValueCollection GetRequestHeaders(string username, string password)
    {
      NameValueCollection headers = new NameValueCollection();

      string credentialsBase64 = Convert.ToBase64String(System.Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(username + ":" + password));
      headers.Add("Authorization", "Basic " + credentialsBase64);

      return headers;
    }

    public ReadOnlyCollection<ViewInfo> GetAllViews()
    {
      // Add http:// protocol if the user has not included
      // a base URL on the ServerUrl. We don't support other protocols yet.
      if (!ServerUrl.StartsWith("http://") && !ServerUrl.StartsWith("https://"))
      { 
        ServerUrl = "http://" + ServerUrl;
      }
      
      ServerUrl = ServerUrl + ":" + Port;

      // Get ALL views
      string allViewsJsonResult = string.Empty;
      using (var sr = WebHelper.DoWebRequest(ServerUrl + "/" + DatabaseName + "/" + "_all_docs?startkey=\"_design/\"&endkey=\"_design0\"&include_docs=true",
       ConnectionTimeout, null, null, Domain, GetRequestHeaders(Username, Password)))
        allViewsJsonResult = sr.ReadToEnd();

      List<ViewInfo> viewInfoList = new List<ViewInfo>();

      // Make a JSON object out of it for easier access
      JsonData allViewsJsonData = JsonMapper.ToObject(allViewsJsonResult);
      foreach (JsonData row in (IEnumerable)allViewsJsonData["rows"])
      {
        JsonData doc = row["doc"];
        if (!((IDictionary)doc).Contains("views"))
          continue;
        IDictionary views = doc["views"];
        foreach (string viewKey in views.Keys)
        {
          string viewName = viewKey.ToString();

          ViewInfo vi = new ViewInfo()
          {
            Id = doc["_id"].ToString(),
            Revision = doc["_rev"].ToString(),
            ViewName = viewName
          };

          viewInfoList.Add(vi);
        }
        
      }

      return viewInfoList.AsReadOnly();
    }

    public StreamReader ExecuteView(ViewInfo view, string queryParameters)
    {
      string jsonUrl = ServerUrl + "/" + DatabaseName + "/" + view.Id + "/_view/" + System.Web.HttpUtility.UrlEncode(view.ViewName);

      if (!string.IsNullOrEmpty(queryParameters))
      {
        jsonUrl += "?" + queryParameters;
      }

      return WebHelper.DoWebRequest(jsonUrl, ConnectionTimeout, null, null, Domain, GetRequestHeaders(Username, Password));
    }
  }

  /// <summary>
  /// A data provider for CouchDB data sources.
  /// </summary>
  public sealed class CouchDbDataProvider : IDataProvider
  {
    private JsonDataProvider _provider;
    private CouchDbDatabase _dataBase;
    private ViewInfo _viewInfo;
    private bool _initialized;

    /// <summary>
    /// If this is set to false, then the data structure remains identical to the one of the JSON provider
    /// </summary>
    public bool FlattenStructure { get; set; }
    /// <summary>
    /// Gets or sets the CouchDB request timeout in seconds.
    /// </summary>
    /// <value>The connection timeout.</value>
    public int ConnectionTimeout { get; set; }

    /// <summary>
    /// Gets or sets the CouchDB request username.
    /// </summary>
    /// <value>The username used for authentication.</value>
    public string Username { get; set; }

    /// <summary>
    /// Gets or sets the CouchDB request password.
    /// </summary>
    /// <value>The password used for authentication.</value>
    public string Password { get; set; }

    /// <summary>
    /// Gets or sets the CouchDB request domain.
    /// </summary>
    /// <value>The domain used for authentication.</value>
    public string Domain { get; set; }


    /// <summary>
    /// Initializes a new instance of the <see cref="CouchDbDataProvider"/> class.
    /// </summary>
    /// <param name="serverUrl">The server URL.</param>
    /// <param name="databaseName">Name of the database.</param>
    /// <param name="viewName">Name of the view. Obtain a list of all views present in a database using the GetAllViews method.</param>
    /// <param name="serverPort">The server port.</param>
    /// <param name="username">Username to use for authenticated requests.</param>
    /// <param name="password">Password to use for authenticated requests.</param>
    /// <param name="domain">Domain to use for authenticated requests. Only used with DIGEST and NTLM authentications.</param>
    public CouchDbDataProvider(string serverUrl, string databaseName, string viewName, string serverPort, string username, string password, string domain)
    {
      FlattenStructure = true;
      ConnectionTimeout = 10;
      Username = username;
      Password = password;
      Domain = domain;

      _dataBase = new CouchDbDatabase(serverUrl, databaseName, ConnectionTimeout, username, password, domain);
      _dataBase.Port = serverPort;
      foreach (ViewInfo viewInfo in _dataBase.GetAllViews())
      {
        if (viewInfo.ViewName == viewName)
        {
          _viewInfo = viewInfo;
          break;
        }
      }
      if (_viewInfo == null)
      {
        throw new LL_BadDatabaseStructure_Exception(string.Format("View \"{0}\" not found in database \"{1}\"",
          viewName, databaseName));
      }
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="CouchDbDataProvider"/> class.
    /// </summary>
    /// <param name="serverUrl">The server URL.</param>
    /// <param name="databaseName">Name of the database.</param>
    /// <param name="viewName">Name of the view. Obtain a list of all views present in a database using the GetAllViews method.</param>
    /// <param name="serverPort">The server port.</param>
    public CouchDbDataProvider(string serverUrl, string databaseName, string viewName, string serverPort) :
      this(serverUrl, databaseName, viewName, serverPort, string.Empty, string.Empty, string.Empty)
    {
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="CouchDbDataProvider"/> class.
    /// </summary>
    /// <param name="serverUrl">The server URL.</param>
    /// <param name="databaseName">Name of the database.</param>
    /// <param name="viewName">Name of the view. Obtain a list of all views present in a database using the GetAllViews method.</param>
    public CouchDbDataProvider(string serverUrl, string databaseName, string viewName) :
      this(serverUrl, databaseName, viewName, "5984")
    {
    }

    public string QueryParameters { get; set; }

    private void Init()
    {
      if (_initialized)
        return;

      _dataBase = new CouchDbDatabase(_dataBase.ServerUrl, _dataBase.DatabaseName, ConnectionTimeout, Username, Password, Domain);
      _provider = new JsonDataProvider(_dataBase.ExecuteView(_viewInfo, QueryParameters));
      _provider.RootTableName = _viewInfo.ViewName;
      _provider.FlattenStructure = FlattenStructure;
      _initialized = true;
    }


    #region IDataProvider members

    bool IDataProvider.SupportsAnyBaseTable
    {
      get { Init(); return ((IDataProvider)_provider).SupportsAnyBaseTable; }
    }

    System.Collections.ObjectModel.ReadOnlyCollection<ITable> IDataProvider.Tables
    {
      get { Init(); return ((IDataProvider)_provider).Tables; }
    }

    System.Collections.ObjectModel.ReadOnlyCollection<ITableRelation> IDataProvider.Relations
    {
      get { Init(); return ((IDataProvider)_provider).Relations; }
    }


    ITable IDataProvider.GetTable(string tableName)
    {
      Init();
      return ((IDataProvider)_provider).GetTable(tableName);
    }

    ITableRelation IDataProvider.GetRelation(string relationName)
    {
      Init();
      return ((IDataProvider)_provider).GetRelation(relationName);
    }
    #endregion

  }
}
