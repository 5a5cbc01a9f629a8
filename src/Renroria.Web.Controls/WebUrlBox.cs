using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    /// <summary>
    /// A url input, entered as text.
    /// </summary>
    public class WebUrlBox : WebTextBox
    {
        public WebUrlBox(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }
    }
}
