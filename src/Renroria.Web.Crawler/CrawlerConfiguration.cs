/*
 * Holds the settings for one crawl as plain properties, each reading and writing its own private
 * field with no checks or side effects. Strings start as null, flags as false and the wait time as
 * zero, and any value, including null, negative or empty, is stored as given. The class keeps no
 * rules between properties, so whatever reads them must give them meaning.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Renroria.Web.Crawler
{
  /// <summary>
  /// Settings for one crawl run. The list properties have internal setters, so code outside this
  /// assembly can fill the existing lists but cannot replace them; they start out empty.
  /// </summary>
  public class CrawlerConfiguration
  {
    private string applicationUrl;
    private bool includeIdentifierTitle;
    private bool includeIdentifierLocation;
    private bool includeIdentifierLocator;
    /// <summary>
    /// Kept apart from IncludeIdentifierLocator: setting either one leaves the other unchanged, so
    /// a locator can be set while its flag stays false.
    /// </summary>
    private string identifierLocator;
    /// <summary>
    /// Created with the object, so each list getter returns a non-null list until code in this
    /// assembly replaces it.
    /// </summary>
    private List<CrawlerConfigurationPaneControl> listOfPaneControls = new List<CrawlerConfigurationPaneControl>();
    private List<CrawlerConfigurationCrawlerControl> listOfCrawlerControls = new List<CrawlerConfigurationCrawlerControl>();
    private List<CrawlerConfigurationCrawlerControl> listOfRestrictedCrawlerControls = new List<CrawlerConfigurationCrawlerControl>();
    private List<string> listOfRestrictedLinks = new List<string>();
    private List<string> listOfAdditionalLinks = new List<string>();
    private bool waitForDocumentCompleted;
    private bool waitForJQueryCompleted;
    /// <summary>
    /// No range or unit is enforced here. Zero is the default and is returned unchanged if the
    /// property is never set.
    /// </summary>
    private int waitForJQueryCompletedTime;
    private bool excludeVisitedUrls;
    private string crawlerDirectory;

    public string ApplicationURL
    {
      get
      {
        return this.applicationUrl;
      }
      set
      {
        this.applicationUrl = value;
      }
    }

    /// <summary>
    /// The three include flags are independent, and any combination, including none, can be set.
    /// </summary>
    public bool IncludeIdentifierTitle
    {
      get
      {
        return this.includeIdentifierTitle;
      }
      set
      {
        this.includeIdentifierTitle = value;
      }
    }

    public bool IncludeIdentifierLocation
    {
      get
      {
        return this.includeIdentifierLocation;
      }
      set
      {
        this.includeIdentifierLocation = value;
      }
    }

    public bool IncludeIdentifierLocator
    {
      get
      {
        return this.includeIdentifierLocator;
      }
      set
      {
        this.includeIdentifierLocator = value;
      }
    }

    public string IdentifierLocator
    {
      get
      {
        return this.identifierLocator;
      }
      set
      {
        this.identifierLocator = value;
      }
    }

    public List<CrawlerConfigurationPaneControl> ListOfPaneControls
    {
      get
      {
        return this.listOfPaneControls;
      }
      // Replacing the list leaves callers that hold the old reference on a detached list.
      // Assigning null makes the getter return null.
      internal set
      {
        this.listOfPaneControls = value;
      }
    }

    public List<CrawlerConfigurationCrawlerControl> ListOfCrawlerControls
    {
      get
      {
        return this.listOfCrawlerControls;
      }
      internal set
      {
        this.listOfCrawlerControls = value;
      }
    }

    public List<CrawlerConfigurationCrawlerControl> ListOfRestrictedCrawlerControls
    {
      get
      {
        return this.listOfRestrictedCrawlerControls;
      }
      internal set
      {
        this.listOfRestrictedCrawlerControls = value;
      }
    }

    public List<string> ListOfRestrictedLinks
    {
      get
      {
        return this.listOfRestrictedLinks;
      }
      internal set
      {
        this.listOfRestrictedLinks = value;
      }
    }

    public List<string> ListOfAdditionalLinks
    {
      get
      {
        return this.listOfAdditionalLinks;
      }
      internal set
      {
        this.listOfAdditionalLinks = value;
      }
    }

    public bool WaitForDocumentCompleted
    {
      get
      {
        return this.waitForDocumentCompleted;
      }
      set
      {
        this.waitForDocumentCompleted = value;
      }
    }

    public bool WaitForJQueryCompleted
    {
      get
      {
        return this.waitForJQueryCompleted;
      }
      set
      {
        this.waitForJQueryCompleted = value;
      }
    }

    /// <summary>
    /// Negative values are accepted and returned as they were set.
    /// </summary>
    public int WaitForJQueryCompletedTime
    {
      get
      {
        return this.waitForJQueryCompletedTime;
      }
      set
      {
        this.waitForJQueryCompletedTime = value;
      }
    }

    public bool ExcludeVisitedUrls
    {
      get
      {
        return this.excludeVisitedUrls;
      }
      set
      {
        this.excludeVisitedUrls = value;
      }
    }

    public string CrawlerDirectory
    {
      get
      {
        return this.crawlerDirectory;
      }
      set
      {
        this.crawlerDirectory = value;
      }
    }
  }
}
