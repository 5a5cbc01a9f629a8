/*
 * Pairs a name with a locator string as two plain settable properties with no validation. Both
 * start as null.
 */
using System.Xml.Serialization;

namespace Renroria.Web.Crawler
{
  public class CrawlerConfigurationCrawlerControl
  {
    private string name;
    private string locator;

    public string Name
    {
      get
      {
        return this.name;
      }
      set
      {
        this.name = value;
      }
    }

    public string Locator
    {
      get
      {
        return this.locator;
      }
      set
      {
        this.locator = value;
      }
    }
  }
}
