/*
 * A link control whose locator selects descendant anchors with a non-empty href, leaving out
 * fragment, ftp:, file:, mailto: and print links.
 */
namespace Renroria.Web.Crawler
{
    public class WebCrawlerLink : WebCrawlerControl
    {
        public override string GetLocator()
        {
            return ".//a[@href and not(@href='') and not(starts-with(@href,'#')) and not(starts-with(@href,'ftp:')) and not(starts-with(@href,'file:')) and not(starts-with(@href,'mailto:')) and not(contains(@href,'window.print()')) and not(contains(@onclick,'window.print()'))]";
        }
    }
}
