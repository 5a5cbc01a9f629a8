using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    /// <summary>
    /// A number input, entered as text.
    /// </summary>
    public class WebNumberBox : WebTextBox
    {
        public WebNumberBox(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }
    }
}
