/*
 * Lets a user drive the crawl by hand: Execute shows a CrawlerInteractionsDlg, and each page
 * enrolment that dialog raises is passed to OnEnrollPage subscribers with the stored Selenium
 * driver and no URL or HTML. Subscribers for both events are kept in private delegate fields
 * through explicit add and remove accessors.
 */
namespace Renroria.Web.Crawler
{
    using OpenQA.Selenium;
    using System;

    public class GenericCrawlerByInteractions : ICrawler
    {
        protected CrawlerConfiguration configuration;
        protected IWebDriver driver;
        private OnEnrollPageHandler OnEnrollPageEvent;
        private OnEnrollReferenceHandler OnEnrollReferenceEvent;

        public GenericCrawlerByInteractions(IWebDriver driver, CrawlerConfiguration configuration)
        {
            this.driver = driver;
            this.configuration = configuration;
        }

        public event OnEnrollPageHandler OnEnrollPage
        {
            add
            {
                // Delegate.Combine accepts a null field and returns a new multicast delegate, so
                // assigning it back keeps one subscriber list.
                this.OnEnrollPageEvent = (OnEnrollPageHandler)Delegate.Combine(this.OnEnrollPageEvent, value);
            }
            remove
            {
                // Removing the last handler makes Delegate.Remove return null, which the
                // null-conditional invoke below tolerates.
                this.OnEnrollPageEvent = (OnEnrollPageHandler)Delegate.Remove(this.OnEnrollPageEvent, value);
            }
        }

        public event OnEnrollReferenceHandler OnEnrollReference
        {
            add
            {
                this.OnEnrollReferenceEvent = (OnEnrollReferenceHandler)Delegate.Combine(this.OnEnrollReferenceEvent, value);
            }
            remove
            {
                this.OnEnrollReferenceEvent = (OnEnrollReferenceHandler)Delegate.Remove(this.OnEnrollReferenceEvent, value);
            }
        }

        public void Execute()
        {
            CrawlerInteractionsDlg dlg = new CrawlerInteractionsDlg();
            dlg.OnEnrollPage += new CrawlerInteractionsDlg.OnEnrollPageEventHandler(this.crawlerInteractionsDlg_OnEnrollPage);
            dlg.ShowDialog();
        }

        private void crawlerInteractionsDlg_OnEnrollPage()
        {
            // Both url and html are passed as null, so handlers have to read the current page from
            // the driver.
            this.OnEnrollPageEvent?.Invoke(this.driver, null, null);
        }
    }
}
