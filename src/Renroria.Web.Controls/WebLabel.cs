/*
 * Read-only label whose Value starts and stops the element's highlight, then returns its Text.
 */
using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    public class WebLabel : WebControl
    {
        public WebLabel(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }

        public override string Value
        {
            get
            {
                StartHighlight();
                StopHighlight();
                return Text;
            }
        }
    }
}
