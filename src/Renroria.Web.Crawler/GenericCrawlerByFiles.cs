/*
 * Enrolls saved HTML files instead of following links. Each file in the configured directory is
 * opened in the driver and waited on. It is then reported through OnEnrollPage with a name taken
 * from the file and the HTML read from disk. No controls are scanned or clicked.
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
    public class GenericCrawlerByFiles : ICrawler
    {
        protected CrawlerConfiguration configuration;
        protected IWebDriver driver;

        public GenericCrawlerByFiles(IWebDriver driver, CrawlerConfiguration configuration)
        {
            this.driver = driver;
            this.configuration = configuration;
        }

        public event OnEnrollPageHandler OnEnrollPage;
        
        public event OnEnrollReferenceHandler OnEnrollReference;

        public void Execute()
        {
            foreach (string filePath in Directory.GetFiles(configuration.CrawlerDirectory))
            {
                driver.Navigate().GoToUrl(filePath);

                WebDriverUtilities.WaitForDocumentCompleted(driver, 30000);
                
                // The name is the last backslash-separated segment cut at its first dot, so
                // "pages\order.list.html" gives "order"; a name without a dot is kept whole.
                string fileNameWithExtension = filePath.Split(new char[] { '\\' }).Reverse().First();
                int extensionIndex = fileNameWithExtension.IndexOf('.');
                string fileName = extensionIndex >= 0 ? fileNameWithExtension.Remove(extensionIndex) : fileNameWithExtension;

                string html = File.ReadAllText(filePath);

                this.EnrollPage(fileName, html);
            }
        }

        protected void EnrollPage(string url, string html)
        {
            if (OnEnrollPage != null)
            {
                // Unlike the live crawler, the driver argument is null and the page arrives as url
                // and html.
                OnEnrollPage(null, url, html);
            }
        }

        protected void EnrollReference(string fromUrl, string toUrl, string xPath)
        {
            if (OnEnrollReference != null)
            {
                OnEnrollReference(fromUrl, toUrl, xPath);
            }
        }
    }
}
