/*
 * Finds crawlable anchors and follows them by href: GetLocator filters out empty, in-page, ftp,
 * file, mailto, logout, popup and print links, and Navigate opens the stored Href.
 */
namespace Renroria.Web.Crawler
{
    using OpenQA.Selenium;

    public class WebCrawlerLinkByHref : WebCrawlerControl
    {
        public override string GetLocator()
        {
            // Concatenating onto null yields " and not(...)" pieces that attach directly after
            // @href in the format below.
            string predicate = null;
            predicate = predicate + " and not(@href='')";
            predicate = predicate + " and not(starts-with(@href,'#'))";
            predicate = predicate + " and not(starts-with(@href,'ftp:'))";
            predicate = predicate + " and not(starts-with(@href,'file:'))";
            predicate = predicate + " and not(starts-with(@href,'mailto:'))";
            predicate = predicate + " and not(contains(@href,'logout'))";
            predicate = predicate + " and not(contains(@href,'signout'))";
            // translate lowercases ASCII letters so "Log Out" matches too; the text must equal the
            // phrase exactly, so extra whitespace defeats it.
            predicate = predicate + " and not(translate(text(), 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz')='log out')";
            predicate = predicate + " and not(translate(text(), 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz')='sign out')";
            predicate = predicate + " and not(@rel='popup')";
            predicate = predicate + " and not(contains(@href,'window.print()'))";
            return string.Format(".//a[@href{0}]", predicate);
        }

        public override bool Navigate(IWebDriver driver)
        {
            // Returns false without navigating when Href is null or empty.
            if (!string.IsNullOrEmpty(base.Href))
            {
                driver.Navigate().GoToUrl(base.Href);
                return true;
            }
            return false;
        }
    }
}
