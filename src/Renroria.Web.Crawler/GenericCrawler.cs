/*
 * Crawls a web application with a Selenium driver, starting from the page the driver already
 * shows. Execute fixes the application root and enrolls the start page. It then walks clickable
 * controls depth-first: NavigateByCrawlerControls scans the current page, and
 * NavigateByPageControl clicks one control, enrolls the new page and a reference to it, and
 * recurses. GetListOfControlsInPane filters candidates through the visited-URL and
 * navigated-control maps kept by the base class for the whole run. Configured additional links are
 * visited last and only enrolled; their controls are not followed.
 */
using System;
using System.Collections.Generic;
using OpenQA.Selenium;
using Renroria.Web.HtmlUtilityPack;
using HtmlAgilityPack;

namespace Renroria.Web.Crawler
{
    public class GenericCrawler: GenericCrawlerBase
    {
        public GenericCrawler(IWebDriver driver, CrawlerConfiguration configuration)
            : base(driver, configuration)
        {
        }

        public override void Execute()
        {
            Uri applicationUri = new Uri(this.driver.Url);
            
            this.applicationURL = applicationUri.GetLeftPart(UriPartial.Authority);

            this.EnrollPage();

            this.NavigateByCrawlerControls();

            foreach (string url in this.configuration.ListOfAdditionalLinks)
            {
                driver.Navigate().GoToUrl(GenericCrawlerBase.GetAbsoluteUrl(this.applicationURL, url));

                this.EnrollPage();
            }            
        }        
        
        internal void NavigateByCrawlerControls()
        {
            // Depth-first: each successful navigation rescans the new page and recurses before the
            // loop moves to the next control, which is taken again from the page the list came
            // from. Recursion depth grows with the navigation chain.
            string url = this.driver.Url;
            List<WebCrawlerControl> listOfControls = GetListOfCrawlerControls(url, this.driver.PageSource, this.driver.Title);

            foreach (WebCrawlerControl control in listOfControls)
            {
                // The previous control's recursion usually leaves the driver on another page, and
                // the XPaths in listOfControls belong to this page's source, so the driver returns
                // here first.
                if (this.driver.Url != url)
                {
                    this.driver.Navigate().GoToUrl(url);
                }
                NavigateByPageControl(control);
            }
        }

        /// <summary>
        /// Nothing happens when the control is already in the navigated map or when its Navigate
        /// call returns false. Only a successful click is recorded, so a control that failed can be
        /// tried again from another page.
        /// </summary>
        internal void NavigateByPageControl(WebCrawlerControl control)
        {
            if (!IsControlNavigated(control))
            {
                if (control.Navigate(this.driver))
                {
                    // Recording before recursing stops a control with the same hash code, found
                    // again on the new page, from being clicked in a loop.
                    AddNavigatedControl(control);

                    EnrollPage();
                    // The reference runs from the source identifier stored on the control at scan
                    // time to the identifier of the page now shown. That source identifier is
                    // unset for menu or component panes.
                    EnrollReference(control.PageId, GetPageIdentifier(driver.Url, driver.PageSource), control.XPath);

                    NavigateByCrawlerControls();
                }
            }
        }
        
        /// <summary>
        /// Only panes flagged Descend contribute. Ordinary panes are scanned first and menu or
        /// component panes second, so page-content controls come earlier in the list and are
        /// clicked first. A document without a node yields an empty list.
        /// </summary>
        internal List<WebCrawlerControl> GetListOfCrawlerControls(string currentUrl, string html, string title)
        {
            List<WebCrawlerControl> listOfControls = new List<WebCrawlerControl>();
            HtmlDocument htmlDoc = HtmlUtilities.GetHtmlDocument(html);

            if (htmlDoc.DocumentNode != null)
            {
                foreach (CrawlerConfigurationPaneControl paneControl in this.configuration.ListOfPaneControls)
                {
                    if (paneControl.Descend && !(paneControl.IsTypeMenu() || paneControl.IsTypeComponent()))
                    {
                        listOfControls.AddRange(GetListOfControlsInPane(currentUrl, htmlDoc, paneControl));
                    }
                }

                foreach (CrawlerConfigurationPaneControl paneControl in this.configuration.ListOfPaneControls)
                {
                    if (paneControl.Descend && (paneControl.IsTypeMenu() || paneControl.IsTypeComponent()))
                    {
                        listOfControls.AddRange(GetListOfControlsInPane(currentUrl, htmlDoc, paneControl));
                    }
                }
            }

            return listOfControls;
        }

        /// <summary>
        /// Every node matching the pane locator is searched twice. Restricted control types are
        /// only recorded as navigated and are never returned. Regular control types become
        /// candidates.
        /// </summary>
        internal virtual List<WebCrawlerControl> GetListOfControlsInPane(string currentUrl, HtmlDocument htmlDoc, CrawlerConfigurationPaneControl paneControl)
        {
            List<WebCrawlerControl> listOfControls = new List<WebCrawlerControl>();

            if (paneControl.Disregard)
            {
                return listOfControls;
            }

            // Collection of the locator area defined on the XML
            HtmlNodeCollection paneNodeColl = htmlDoc.DocumentNode.SelectNodes(paneControl.Locator);

            if (paneNodeColl != null)
            {
                foreach(HtmlNode paneNode in paneNodeColl)
                {
                    if(paneNode != null)
                    { 
                        // A restricted match is built like a candidate so that its hash lands in
                        // the navigated map, which makes IsControlNavigated reject an equal
                        // control later.
                        foreach (WebCrawlerControl restrictedControl in this.listOfRestrictedCrawlerControls)
                        {
                            HtmlNodeCollection controlNodeColl = paneNode.SelectNodes(restrictedControl.GetLocator());

                            if (controlNodeColl != null)
                            {
                                foreach (HtmlNode controlNode in controlNodeColl)
                                {
                                    WebCrawlerControl control = WebCrawlerControl.Instantiate(restrictedControl.GetType());

                                    if(!(paneControl.IsTypeMenu() || paneControl.IsTypeComponent()))
                                    {
                                        control.PageId = GetPageIdentifier(currentUrl, htmlDoc);
                                    }
                                    
                                    control.Pane = paneControl.Name;
                                    control.XPath = controlNode.XPath;
                                    control.Text = GetElementIdentifier(controlNode);
                                    control.Href = null;
                                    AddNavigatedControl(control);
                                }
                            }
                        }

                        foreach (WebCrawlerControl crawlerControl in this.listOfCrawlerControls)
                        {
                            HtmlNodeCollection controlNodeColl = paneNode.SelectNodes(crawlerControl.GetLocator());

                            if (controlNodeColl != null)
                            {
                                foreach (HtmlNode controlNode in controlNodeColl)
                                {
                                    string href = null;

                                    string attributeValue = controlNode.GetAttributeValue("href", null);
                                    if (!string.IsNullOrEmpty(attributeValue))
                                    {
                                        href = GetAbsoluteUrl(currentUrl, attributeValue);
                                    }

                                    // Controls without an href always pass. A link passes only
                                    // when it is not restricted, lies inside applicationURL, and
                                    // is not yet visited; visited counts only when
                                    // ExcludeVisitedUrls is on.
                                    if (string.IsNullOrEmpty(href) || !(IsUrlRestricted(href) || !IsUrlValidApplicationURL(this.applicationURL, href) || IsUrlVisited(href)))
                                    {
                                        if (HtmlUtilities.IsHtmlNodeVisible(controlNode))
                                        {
                                            WebCrawlerControl control = WebCrawlerControl.Instantiate(crawlerControl.GetType());

                                            if (!(paneControl.IsTypeMenu() || paneControl.IsTypeComponent()))
                                            {
                                                control.PageId = GetPageIdentifier(currentUrl, htmlDoc);
                                            }

                                            control.Pane = paneControl.Name;
                                            control.XPath = controlNode.XPath;
                                            control.Text = GetElementIdentifier(controlNode);
                                            control.Href = href;

                                            // Ignored panes mark their controls as navigated so no
                                            // later scan clicks them. Other panes add a control
                                            // only if an equal one was not already clicked or
                                            // blocked.
                                            if (paneControl.IsTypeIgnored())
                                            {
                                                AddNavigatedControl(control);
                                            }
                                            else if (!IsControlNavigated(control))
                                            {
                                                listOfControls.Add(control);
                                            }

                                            // The href is marked visited when it is found, not
                                            // when it is clicked, so with ExcludeVisitedUrls on
                                            // the same link on a later page is filtered out.
                                            AddVisitedUrl(href);
                                        }
                                    }
                                }
                            }
                        }

                        // Menu and component panes are never disregarded here, so they are
                        // rescanned on every page.
                        if (!(paneControl.IsTypeMenu() || paneControl.IsTypeComponent()))
                        {
                            if (!paneControl.Dynamic)
                            {
                                // The paneControl carries the Disregard flag to avoid the loop to go over again this area. The paneControl object is once added and will be used along all the process to control the behaviour.
                                paneControl.Disregard = true;
                            }
                        }
                    }
                }
            }

            return listOfControls;
        }

        internal static bool IsUrlValidApplicationURL(string applicationUrl, string url)
        {
            if (!string.IsNullOrEmpty(url))
            {
                if (string.IsNullOrEmpty(applicationUrl))
                {
                    return true;
                }
                else
                {
                    // The host and port must match, not merely begin the same.
                    if ((url.ToLower() + "/").StartsWith(applicationUrl.ToLower().TrimEnd('/') + "/"))
                    {
                        return true;
                    }
                }
            }
            return false;
        }
    }
}
