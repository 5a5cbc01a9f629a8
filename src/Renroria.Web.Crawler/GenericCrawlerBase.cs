/*
 * Holds the state and helpers that the live crawler uses for a whole run. That state is the
 * driver, the configuration, the application root, control templates built from configuration, and
 * maps of visited URLs and clicked controls. Derived crawlers implement Execute and call
 * EnrollPage and EnrollReference, which wait for the page as configured and raise the public
 * events. Page identifiers join up to three configured parts (URL path, title text, pane locator
 * text) with "#". Context expressions built with || and && test whether XPaths match in a
 * document.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OpenQA.Selenium;
using Renroria.Web.HtmlUtilityPack;
using HtmlAgilityPack;
using System.IO;

namespace Renroria.Web.Crawler
{
    public abstract class GenericCrawlerBase: ICrawler
    {
        protected CrawlerConfiguration configuration;
        protected IWebDriver driver;
        protected string applicationURL;
        protected List<WebCrawlerControl> listOfCrawlerControls;
        protected List<WebCrawlerControl> listOfRestrictedCrawlerControls;
        /// <summary>
        /// Keyed by absolute URL; only the presence of a key matters, since every value added is
        /// true.
        /// </summary>
        protected Dictionary<string, bool> mapOfVisitedUrls;
        /// <summary>
        /// Keyed by the control's GetHashCode, so controls with equal hash codes count as one.
        /// </summary>
        protected Dictionary<int, bool> mapOfNavigatedControls;

        /// <summary>
        /// Creates the crawler controls the configuration names; a custom control takes its
        /// configured locator.
        /// </summary>
        protected GenericCrawlerBase(IWebDriver driver, CrawlerConfiguration configuration)
        {
            this.driver = driver;
            this.configuration = configuration;
            this.mapOfVisitedUrls = new Dictionary<string, bool>();
            this.mapOfNavigatedControls = new Dictionary<int, bool>();
            // Each configured name becomes a template instance; the pane scanner uses its locator
            // and creates a fresh instance of its type for every matched node.
            this.listOfCrawlerControls = configuration.ListOfCrawlerControls.Select(CreateCrawlerControl).ToList();
            this.listOfRestrictedCrawlerControls = configuration.ListOfRestrictedCrawlerControls.Select(CreateCrawlerControl).ToList();
        }

        private static WebCrawlerControl CreateCrawlerControl(CrawlerConfigurationCrawlerControl configurationControl)
        {
            WebCrawlerControl control = WebCrawlerControl.GetInstanceOfCrawlerControl(configurationControl.Name);
            if (control is WebCrawlerControlCustom customControl)
            {
                customControl.Locator = configurationControl.Locator;
            }
            return control;
        }

        public abstract void Execute();

        public event OnEnrollPageHandler OnEnrollPage;

        public event OnEnrollReferenceHandler OnEnrollReference;

        /// <summary>
        /// Both waits finish before the event is raised, so a handler sees the loaded page. The
        /// event passes the driver with a null url and null html, so handlers read the page from
        /// the driver.
        /// </summary>
        protected void EnrollPage()
        {
            if (this.configuration.WaitForDocumentCompleted)
            {
                // The document wait uses a fixed 30000 limit, while the jQuery wait takes its
                // limit from configuration.
                WebDriverUtilities.WaitForDocumentCompleted(this.driver, 30000);
            }
            if (this.configuration.WaitForJQueryCompleted)
            {
                WebDriverUtilities.WaitForJQueryCompleted(this.driver, this.configuration.WaitForJQueryCompletedTime);
            }
            if (this.OnEnrollPage != null)
            {
                this.OnEnrollPage(this.driver, null, null);
            }
        }

        protected void EnrollReference(string fromUrl, string toUrl, string xPath)
        {
            if (this.OnEnrollReference != null)
            {
                this.OnEnrollReference(fromUrl, toUrl, xPath);
            }
        }

        // URL management
        internal bool IsUrlRestricted(string url)
        {
            if (!string.IsNullOrEmpty(url))
            {
                // Callers pass absolute URLs, so the configured list has to hold them in the same
                // absolute form to match.
                return this.configuration.ListOfRestrictedLinks.Contains(url);
            }
            return false;
        }

        internal void AddVisitedUrl(string url)
        {
            // Empty URLs are skipped, and repeated calls for one URL leave a single entry.
            if ((!string.IsNullOrEmpty(url) && !this.mapOfVisitedUrls.ContainsKey(url)))
            {
                this.mapOfVisitedUrls.Add(url, true);
            }
        }

        internal bool IsUrlVisited(string url)
        {
            // With ExcludeVisitedUrls off, every URL reports as unvisited, so links are offered on
            // every page even though they are still recorded.
            if (!this.configuration.ExcludeVisitedUrls)
            {
                return false;
            }
            if ((!string.IsNullOrEmpty(url) && this.mapOfVisitedUrls.ContainsKey(url)))
            {
                return true;
            }
            return false;
        }

        internal void AddNavigatedControl(WebCrawlerControl control)
        {
            if (!this.mapOfNavigatedControls.ContainsKey(control.GetHashCode()))
            {
                this.mapOfNavigatedControls.Add(control.GetHashCode(), true);
            }
        }

        internal bool IsControlNavigated(WebCrawlerControl control)
        {
            return this.mapOfNavigatedControls.ContainsKey(control.GetHashCode());
        }

        internal string GetIdentifierLocation(string url)
        {
            if (this.configuration.IncludeIdentifierLocation)
            {
                return this.GetUniformResourceLocator(url);
            }
            return null;
        }

        internal string GetIdentifierTitle(string html)
        {
            HtmlDocument htmlDoc = HtmlUtilities.GetHtmlDocument(html);
            return this.GetIdentifierTitle(htmlDoc);
        }

        internal string GetIdentifierTitle(HtmlDocument htmlDoc)
        {
            // Returns null when titles are disabled, the document has no node, or the title
            // element is missing or empty.
            if ((this.configuration.IncludeIdentifierTitle && htmlDoc.DocumentNode != null))
            {
                string title = this.FindIdentifierTitleInDocument(htmlDoc);
                if (!string.IsNullOrEmpty(title))
                {
                    return title;
                }
            }
            return null;
        }

        internal string FindIdentifierTitleInDocument(HtmlDocument htmlDoc)
        {
            HtmlNode titleNode = htmlDoc.DocumentNode.SelectSingleNode("//title");
            if (titleNode != null)
            {
                return HtmlUtilities.GetHtmlNodeInnerText(titleNode);
            }
            return null;
        }

        internal string GetIdentifierLocator(string html)
        {
            HtmlDocument htmlDoc = HtmlUtilities.GetHtmlDocument(html);
            return this.GetIdentifierLocator(htmlDoc);
        }

        internal string GetIdentifierLocator(HtmlDocument htmlDoc)
        {
            // Panes are tried in configuration order, and in each only the first matching node is
            // used. Inside that node the ';'-separated XPaths are tried in order, so "//h1;//h2"
            // prefers h1 text. A pane that yields no text passes on to the next pane.
            if ((this.configuration.IncludeIdentifierLocator && !string.IsNullOrEmpty(this.configuration.IdentifierLocator) && htmlDoc.DocumentNode != null))
            {
                foreach (CrawlerConfigurationPaneControl configurationPaneControl in this.configuration.ListOfPaneControls)
                {
                    HtmlNode paneNode = htmlDoc.DocumentNode.SelectSingleNode(configurationPaneControl.Locator);
                    if (paneNode != null)
                    {
                        string[] locatorIdentifiers = this.configuration.IdentifierLocator.Split(new char[]
			            {
				            ';'
			            }, StringSplitOptions.RemoveEmptyEntries);
                        foreach (string locator in locatorIdentifiers)
                        {
                            HtmlNode identifierNode = paneNode.SelectSingleNode(locator.Trim());
                            if (identifierNode != null)
                            {
                                string title = HtmlUtilities.GetHtmlNodeInnerText(identifierNode);
                                if (!string.IsNullOrEmpty(title))
                                {
                                    return title;
                                }
                            }
                        }
                    }
                }
            }
            return null;
        }

        internal bool DoesContextIdentifierExist(string contextIdentifier, HtmlDocument doc)
        {
            return (doc.DocumentNode != null) && EvaluateContextIdentifierOrStatement(contextIdentifier, doc);
        }

        /// <summary>
        /// An expression is an OR of AND groups without parentheses: "//a || //b &amp;&amp; //c" is
        /// true if //a matches, or if both //b and //c match. Each piece is a trimmed XPath
        /// evaluated against the whole document.
        /// </summary>
        internal bool EvaluateContextIdentifierOrStatement(string contextIdentifier, HtmlDocument doc)
        {
            if (doc.DocumentNode != null)
            {
                string[] contexts = contextIdentifier.Split(new string[] { "||" }, StringSplitOptions.RemoveEmptyEntries);

                foreach (string context in contexts)
                {
                    if (context.Contains("&&"))
                    {
                        if (EvaluateContextIdentifierAndStatement(context, doc))
                            return true;
                    }
                    else if ((doc.DocumentNode.SelectSingleNode(context.Trim()) != null))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        internal bool EvaluateContextIdentifierAndStatement(string contextIdentifier, HtmlDocument doc)
        {
            if (doc.DocumentNode != null)
            {
                // Reached only for groups containing "&&"; the group fails on the first XPath that
                // finds nothing.
                string[] statements = contextIdentifier.Split(new string[] { "&&" }, StringSplitOptions.RemoveEmptyEntries);

                foreach (string context in statements)
                {
                    if (doc.DocumentNode.SelectSingleNode(context.Trim()) == null)
                        return false;
                }

                return true;
            }

            return false;
        }

        // Identification
        internal string GetPageIdentifier(string url, string html)
        {
            // Null means the HTML yielded no document node; an empty string means no identifier
            // part was enabled or found.
            HtmlDocument doc = HtmlUtilities.GetHtmlDocument(html);

            if (doc.DocumentNode == null)
                return null;

            return this.GetPageIdentifier(url, doc);
        }

        internal string GetPageIdentifier(string url, HtmlDocument htmlDoc)
        {
            List<string> identifierList = new List<string>();

            string identifier = this.GetIdentifierLocation(url);
            if (!string.IsNullOrEmpty(identifier))
            {
                identifierList.Add(identifier);
            }
            identifier = this.GetIdentifierTitle(htmlDoc);
            if (!string.IsNullOrEmpty(identifier))
            {
                identifierList.Add(identifier);
            }
            identifier = this.GetIdentifierLocator(htmlDoc);
            if (!string.IsNullOrEmpty(identifier))
            {
                identifierList.Add(identifier);
            }

            // Parts keep the order location, title, locator, as in "/app/p.aspx#Orders#Order 17".
            return string.Join("#", identifierList);
        }

        internal string GetElementIdentifier(HtmlNode node)
        {
            // Only links and buttons contribute text; other elements, and links or buttons without
            // text, give an empty string rather than null.
            if (HtmlUtilities.IsHtmlNodeLink(node) || HtmlUtilities.IsHtmlNodeButton(node))
            {
                string text = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(text))
                {
                    return text;
                }
            }
            return "";
        }

        internal static string GetAbsoluteUrl(string applicationUrl, string url)
        {
            try
            {
                if (url.ToLower().StartsWith("www."))
                {
                    return url;
                }

                System.Uri uri = new Uri(url, UriKind.RelativeOrAbsolute);

                if (!uri.IsAbsoluteUri)
                {
                    System.Uri applicationUri = new Uri(applicationUrl);

                    uri = new Uri(new Uri(applicationUri.GetLeftPart(UriPartial.Path)), uri);
                }

                return uri.ToString();
            }
            catch
            {
                return url;
            }
        }

        /// <summary>
        /// Derived crawlers can override this to choose the location part. Relative or unparsable
        /// URLs come back unchanged, and absolute ones lose scheme, host, query and fragment.
        /// </summary>
        public virtual string GetUniformResourceLocator(string url)
        {
            try
            {
                System.Uri uri = new Uri(url, UriKind.RelativeOrAbsolute);
                if (uri.IsAbsoluteUri)
                {
                    url = (new Uri(url)).LocalPath;
                }
            }
            catch
            {
            }

            return url;
        }
    }
}
