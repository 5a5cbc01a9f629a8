/*
 * Text box whose Enter replaces the content: it waits until clickable, clears the field, then
 * types the value. A null value leaves the field untouched.
 */
using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    public class WebTextBox : WebControl
    {
        public WebTextBox(IWebDriver driver, By locator)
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
            StartHighlight();
            // SendKeys adds to the existing text, so clearing first is what makes this a replace.
            Clear();
            SendKeys(value);
            StopHighlight();
        }
    }
}
