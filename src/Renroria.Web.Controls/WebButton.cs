using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    /// <summary>
    /// A button; Click and IsPresent come from WebControl.
    /// </summary>
    public class WebButton : WebControl
    {
        public WebButton(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }
    }
}
