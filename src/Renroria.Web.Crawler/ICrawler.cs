/*
 * Defines the crawler contract: Execute runs a crawl, and the two events report enrolled pages and
 * links between pages.
 */
namespace Renroria.Web.Crawler
{
    using OpenQA.Selenium;

    /// <summary>
    /// url and html default to null, so an implementation may raise this with only the driver.
    /// </summary>
    public delegate void OnEnrollPageHandler(IWebDriver driver, string url = null, string html = null);

    public delegate void OnEnrollReferenceHandler(string fromUrl, string toUrl, string caption);
    
    public interface ICrawler
    {
        void Execute();

        event OnEnrollPageHandler OnEnrollPage;

        event OnEnrollReferenceHandler OnEnrollReference;
    }
}
