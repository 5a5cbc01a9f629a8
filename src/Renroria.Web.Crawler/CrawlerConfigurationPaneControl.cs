/*
 * Describes one pane control as a name, a locator, an integer type code and three flags. The
 * IsType methods compare the stored integer with members of CrawlerPaneControlType cast to int. A
 * Type matching none of those four members therefore makes all four methods return false.
 */
using System.Xml.Serialization;

namespace Renroria.Web.Crawler
{
  public class CrawlerConfigurationPaneControl
  {
    private string name;
    /// <summary>
    /// Kept as a raw int, not the enum, so any number can be stored. It defaults to zero.
    /// </summary>
    private int type;
    private string locator;
    /// <summary>
    /// The three flags default to false and do not depend on one another or on Type.
    /// </summary>
    private bool descend;
    private bool dynamic;
    private bool disregard;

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

    public int Type
    {
      get
      {
        return this.type;
      }
      set
      {
        this.type = value;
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

    public bool Descend
    {
      get
      {
        return this.descend;
      }
      set
      {
        this.descend = value;
      }
    }

    public bool Dynamic
    {
      get
      {
        return this.dynamic;
      }
      set
      {
        this.dynamic = value;
      }
    }

    public bool Disregard
    {
      get
      {
        return this.disregard;
      }
      set
      {
        this.disregard = value;
      }
    }

    public bool IsTypeMenu()
    {
      return this.Type == (int)CrawlerPaneControlType.Menu;
    }

    public bool IsTypeComponent()
    {
      return this.Type == (int)CrawlerPaneControlType.Component;
    }

    public bool IsTypePage()
    {
      return this.Type == (int)CrawlerPaneControlType.Page;
    }

    public bool IsTypeIgnored()
    {
      return this.Type == (int)CrawlerPaneControlType.Ignored;
    }
  }
}
