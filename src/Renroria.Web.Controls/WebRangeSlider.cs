/*
 * Moves a range input to a target value by pressing one arrow key per unit, counted from the
 * current value attribute. Min and Max return the min and max attributes.
 */
using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    public class WebRangeSlider : WebControl
    {
        public WebRangeSlider(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }

        public override void Enter(string value)
        {
            WaitForElementClickable();
            StartHighlight();
            var delta = 0;
            var direction = true;
            // Both strings must parse as integers; null or non-numeric text throws.
            var providedSlider = int.Parse(value);
            var currentSlider = int.Parse(GetAttribute("value"));
            // A negative target is reached by moving left past zero: -5 from a current 30 gives 35
            // left presses.
            if (providedSlider < 0)
            {
                direction = false;
                providedSlider = providedSlider*-1;
                delta = providedSlider + currentSlider;
            }
            else
            {
                // A target below the current value moves left by the difference.
                delta = providedSlider - currentSlider;
                // Example: target 20 from 50 gives delta -30, which becomes 30 left presses.
                if (delta < 0)
                {
                    direction = false;
                    delta = -delta;
                }
            }

            // Each key press moves by the input's step, so the press count equals units only when
            // step is 1.
            for (var step = 0; step < delta; step++)
            {
                if (direction)
                {
                    SendKeys(Keys.ArrowRight);
                }
                else
                {
                    SendKeys(Keys.ArrowLeft);
                }
            }
            StopHighlight();
        }

        public virtual string Min
        {
            get { return GetAttribute("min"); }
        }

        public virtual string Max
        {
            get { return GetAttribute("max"); }
        }
    }
}
