/*
 * Crawler control whose XPath locator is simply the Locator property set from configuration.
 */
using OpenQA.Selenium;

namespace Renroria.Web.Crawler
{
    public class WebCrawlerControlCustom : WebCrawlerControl
    {
        public string Locator { get; set; }

        public override string GetLocator()
        {
            return this.Locator;
        }
    }
}
