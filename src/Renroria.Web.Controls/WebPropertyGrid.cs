using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    /// <summary>
    /// A property grid; only its presence is checked.
    /// </summary>
    public class WebPropertyGrid : WebControl
    {
        public WebPropertyGrid(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }
    }
}
