/*
 * Exposes the lists of a SharePoint site as report tables through calls to its REST _api endpoint.
 * Nothing is fetched until the first access to Tables, Relations, GetTable or GetRelation, each of
 * which calls Init. Init loads the list feed as XML, builds a SharePointList for each visible list
 * with attachments enabled, then adds the lookup target lists not yet loaded as hidden lookup
 * tables. Each SharePointList makes its own requests through SendRestRequest and fills the
 * _listIds and _relations collections held here.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;

using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;

namespace evrilix.Reporting.DataProviders
{
  public sealed class SharePointDataProvider : IDataProvider, ISupportsLogger
  {
    private ILlLogger _logger;

    private bool _initialized;

    private List<ITable> _listSchemas;

    /// <summary>
    /// Maps list id to list title; SharePointList reads it to find the table that a relationship
    /// field points to.
    /// </summary>
    internal Dictionary<string, string> _listIds;

    public string Url { get; private set; }
    private string _username;
    private string _domain;
    private string _password;
    public int ConnectionTimeout { get; set; }

    public SharePointDataProvider(string url) : this(url, "", "", "")
    {
    }
    
    /// <summary>
    /// Filled by SharePointList constructors during Init, not by this class.
    /// </summary>
    internal List<ITableRelation> _relations = new List<ITableRelation>();

    public SharePointDataProvider(string url, string username, string password, string domain)
    {
      Url = url;
      _username = username;
      // Null password and domain become empty; the username stays as given and only decides
      // whether credentials are sent.
      _password = password == null ? string.Empty : password;
      _domain = domain == null ? string.Empty : domain;
      // Passed to TimeoutWebClient for every request and image download.
      ConnectionTimeout = 10;
    }


    private void Init()
    {
      if (_initialized) return;
      // If this request throws, _initialized stays false and the next access tries again.
      var listsResult = SendRestRequest("lists", SharePointResponseType.Xml);
      _initialized = true;
      _listSchemas = new List<ITable>();

      // A reply that does not start with XML leaves no tables, and _listIds then stays unset.
      if (listsResult.StartsWith("<"))
      {
        var xDoc = new XmlDocument { XmlResolver = null };
        XmlReader reader = XmlReader.Create(new StringReader(listsResult),new XmlReaderSettings().SetToDefaultXmlReaderSettings());
        xDoc.Load(reader);

        var nsmgr = new XmlNamespaceManager(xDoc.NameTable);
        nsmgr.AddNamespace("ns", "http://www.w3.org/2005/Atom");
        nsmgr.AddNamespace("d", "http://schemas.microsoft.com/ado/2007/08/dataservices");
        nsmgr.AddNamespace("m", "http://schemas.microsoft.com/ado/2007/08/dataservices/metadata");

        var xnList = xDoc.GetElementsByTagName("entry");
        _listIds = new Dictionary<string, string>();

        var alLookupLists = new List<string>();
        var lookupData = new Dictionary<string, XmlNode>();

        foreach (XmlNode node in xnList)
        {
          var props = node.SelectSingleNode("ns:content", nsmgr);
          var hiddenNode = props.SelectSingleNode("m:properties/d:Hidden", nsmgr);
          var attachmentsNode = props.SelectSingleNode("m:properties/d:EnableAttachments", nsmgr);
          var idNode = props.SelectSingleNode("m:properties/d:Id", nsmgr);

          lookupData.Add(idNode.InnerText, node);

          // Only visible lists with attachments enabled become tables, but every entry goes into
          // lookupData so that lookup targets can be found by id later.
          if (hiddenNode != null && hiddenNode.InnerText == "false" && attachmentsNode.InnerText == "true")
          {
            var titleNode = props.SelectSingleNode("m:properties/d:Title", nsmgr);
            if (titleNode != null)
            {
              // The id is registered before the list is built, and a list creates relations only
              // to lists already registered, so a relation appears only if its target came earlier
              // in the feed or is the list itself.
              _listIds.Add(idNode.InnerText, titleNode.InnerText);

              var list = new SharePointList(titleNode.InnerText, this, false);
              alLookupLists.AddRange(list._lookupLists);
              _listSchemas.Add(list);
            }
          }
        }

        // Lookup targets that are not loaded yet are added with isHiddenLookup true, which keeps
        // all their fields; the Contains check stops a target referenced by several lists from
        // being added twice.
        foreach (var id in alLookupLists)
        {
          if (!_listIds.Keys.Contains(id))
          {
            var titleNode = lookupData[id].SelectSingleNode("ns:content/m:properties/d:Title", nsmgr);
            _listIds.Add(id, titleNode.InnerText);
            _listSchemas.Add(new SharePointList(titleNode.InnerText, this, true));
          }
        }
      }
    }

    private ILlLogger Logger
    {
      get { return _logger ?? LoggingHelper.LlCoreDebugOutputLogger; }
    }

    public void SetLogger(ILlLogger logger, bool overrideExisting)
    {
      // Sets the logger when none is set yet, or when overriding is requested.
      if (_logger == null | overrideExisting) _logger = logger;
    }

    bool IDataProvider.SupportsAnyBaseTable
    {
      get { return false; }
    }

    ReadOnlyCollection<ITableRelation> IDataProvider.Relations
    {
      get { Init(); return _relations.AsReadOnly(); }
    }

    ITableRelation IDataProvider.GetRelation(string relationName)
    {
      Init();
      foreach (var rel in _relations)
      {
        if (rel.RelationName == relationName)
        {
          return rel;
        }
      }
      return null;
    }

    ReadOnlyCollection<ITable> IDataProvider.Tables
    {
      get { Init(); return _listSchemas.AsReadOnly(); }
    }

    ITable IDataProvider.GetTable(string tableName)
    {
      Init();
      foreach (var table in _listSchemas)
      {
        if (table.TableName == tableName)
        {
          return table;
        }
      }
      return null;
    }

    /// <summary>
    /// Builds Url/_api/request, so Url X and request lists give X/_api/lists. Json responses ask
    /// for the verbose OData format, which SharePointList reads under d.results. The result is
    /// trimmed so callers can test its first character for XML. Errors are logged with the URL and
    /// rethrown unchanged.
    /// </summary>
    internal string SendRestRequest(string request, SharePointResponseType responseType)
    {
      var wc = new TimeoutWebClient(ConnectionTimeout);
      if (responseType == SharePointResponseType.Json)
      {
        wc.Headers.Add("accept", "application/json;odata=verbose");
      }
      wc.Encoding = Encoding.UTF8;
      if (!string.IsNullOrEmpty(_username))
      {
        wc.Credentials = new NetworkCredential(_username, _password, _domain);
      }

      var url = string.Format("{0}/_api/{1}", Url, request);
      try
      {
        var result = wc.DownloadString(url);
        return result.Trim();
      }
      catch (Exception e)
      {
        Logger.Error(LogCategory.DataProvider, "SharepointProvider: Exception while loading URL '{0}': {1}.", url, e.ToString());
        throw;
      }
    }

    internal Image GetImage(string url)
    {
      using (var wc = new TimeoutWebClient(ConnectionTimeout))
      {
        return Image.FromStream(wc.OpenRead(url));
      }
    }
  }

  internal class SharePointListRelation : ITableRelation
  {
    public SharePointListRelation(string relationName, string parentTableName, string childTableName, string childColumnName, string parentColumnName)
    {
      RelationName = relationName;
      ParentTableName = parentTableName;
      ChildTableName = childTableName;
      ChildColumnName = childColumnName;
      ParentColumnName = parentColumnName;
    }

    public string RelationName { get; private set; }

    public string ParentColumnName { get; private set; }

    public string ChildColumnName { get; private set; }

    public string ParentTableName { get; private set; }

    public string ChildTableName { get; private set; }
  }
}
