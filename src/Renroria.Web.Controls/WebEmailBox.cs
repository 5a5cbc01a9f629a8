using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    /// <summary>
    /// An email input, entered as text.
    /// </summary>
    public class WebEmailBox : WebTextBox
    {
        public WebEmailBox(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }
    }
}
