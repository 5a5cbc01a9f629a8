/*
 * Supplies an XPath matching button, submit and reset inputs and button elements beneath the
 * context node.
 */
namespace Renroria.Web.Crawler
{
    public class WebCrawlerButton : WebCrawlerControl
    {
        public override string GetLocator()
        {
            return ".//input[@type='button'] | .//input[@type='submit'] | .//input[@type='reset'] | .//button";
        }
    }
}
