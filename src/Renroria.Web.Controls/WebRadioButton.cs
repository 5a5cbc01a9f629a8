/*
 * Radio button whose Enter(true) waits, moves to and clicks the element, while null or false does
 * nothing, since a click can only select a radio button. Value reads Selected, and its setter
 * routes through Enter.
 */
using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    public class WebRadioButton : WebControl
    {
        public WebRadioButton(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }

        public virtual void Enter(bool? value)
        {
            if (value == null)
            {
                return;
            }
            if (value.Value)
            {
                WaitForElementClickable();
                MoveToElement();
                StartHighlight();
                ClickOnElement();
                StopHighlight();
            }
        }


        public virtual bool Value
        {
            get { return Selected; }
            set { Enter(value); }
        }
    }
}
