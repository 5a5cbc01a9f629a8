/*
 * Time input whose Enter types the value as keystrokes without clearing first, and whose Clear
 * sends one Delete key. Both wait until clickable, move to the element and highlight it.
 */
using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    public class WebTimeBox : WebControl
    {
        public WebTimeBox(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }

        public override void Enter(string value)
        {
            if (value == null)
            {
                return;
            }
            WaitForElementClickable();
            MoveToElement();
            StartHighlight();
            SendKeys(value);
            StopHighlight();
        }
        public override void Clear()
        {
            WaitForElementClickable();
            MoveToElement();
            StartHighlight();
            SendKeys(Keys.Delete);
            StopHighlight();
        }
    }
}
