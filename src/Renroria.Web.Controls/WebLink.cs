using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    /// <summary>
    /// A hyperlink; Click and IsPresent come from WebControl.
    /// </summary>
    public class WebLink : WebControl
    {
        public WebLink(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }
    }
}
