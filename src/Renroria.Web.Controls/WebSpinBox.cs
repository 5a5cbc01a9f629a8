using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    /// <summary>
    /// A spin box input, entered as text.
    /// </summary>
    public class WebSpinBox : WebTextBox
    {
        public WebSpinBox(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }
    }
}
