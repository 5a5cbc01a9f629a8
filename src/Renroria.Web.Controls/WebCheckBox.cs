/*
 * Drives a checkbox through Selenium toward a requested checked state, clicking it only when the
 * requested value differs from its current Selected value.
 */
using OpenQA.Selenium;
using OpenQA.Selenium.Interactions;

namespace Renroria.Web.Controls
{
    public class WebCheckBox : WebControl
    {
        public WebCheckBox(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }

        public virtual void Enter(bool? value)
        {
            // A null request leaves the box untouched.
            if( value != null)
            {
                // Comparing first means that repeating the same value causes no further click.
                if (value != Selected)
                {
                    WaitForElementClickable();
                    MoveToElement();
                    StartHighlight();
                    ClickOnElement();
                    StopHighlight();
                }
            }
        }

        /// <summary>
        /// Get the Selected value of the IWebElement object.
        /// Set the Selected value of the IWebElement object.
        /// </summary>
        public virtual bool Value
        {
            get
            {
                return Selected;
            }
            set
            {
                // The bool converts to a non-null bool?, so the setter always reaches the
                // comparison in Enter.
                Enter(value);
            }
        }
    }
}
