/*
 * Adapts ASP.NET data source controls to the provider model by reading their data once, at
 * construction, into an XML or object provider. The SQL and Access wrappers call Select with newly
 * created, empty select arguments.
 */
using System.Data;
using System.Web.UI.WebControls;

namespace evrilix.Reporting.DataProviders;

internal class XmlDataSourceDataProvider : DataProviderWrapper
{
  internal XmlDataSourceDataProvider(XmlDataSource dataSource)
  {
    Provider = new XmlDataProvider(dataSource.GetXmlDocument());
  }
}

internal class ObjectDataSourceDataProvider : DataProviderWrapper
{
  internal ObjectDataSourceDataProvider(ObjectDataSource dataSource)
  {
    Provider = new ObjectDataProvider(dataSource.Select());
  }
}

internal class SqlDataSourceDataProvider : DataProviderWrapper
{
  internal SqlDataSourceDataProvider(SqlDataSource dataSource)
  {
    var args = new System.Web.UI.DataSourceSelectArguments();
    Provider = new ObjectDataProvider(dataSource.Select(args));
  }
}

internal class AccessDataSourceDataProvider : DataProviderWrapper
{
  internal AccessDataSourceDataProvider(AccessDataSource dataSource)
  {
    var args = new System.Web.UI.DataSourceSelectArguments();
    Provider = new ObjectDataProvider(dataSource.Select(args));
  }
}
