/*
 * Classifies a crawled pane control as menu, component, page, or ignored.
 */
namespace Renroria.Web.Crawler
{
    public enum CrawlerPaneControlType
    {
        Menu,
        Component,
        Page,
        Ignored
    }
}
