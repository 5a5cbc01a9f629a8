/*
 * Selects options in an HTML select element by their visible text and reads the selection back.
 * Each Enter overload waits for the element, moves to it and highlights it, then clears every
 * selection and clicks the matching options. Option text passes through NormalizeSpace before an
 * exact comparison, while the value passed in is compared as given. The Value getter joins the
 * selected texts with '#', and its setter routes back to Enter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OpenQA.Selenium;
using OpenQA.Selenium.Support.Extensions;

namespace Renroria.Web.Controls
{
    public class WebListBox : WebComboBox
    {
        public WebListBox(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }

        public override void Enter(string value)
        {
            if (value != null)
            {
                WaitForElementClickable();
                MoveToElement();
                StartHighlight();
                var select = new OpenQA.Selenium.Support.UI.SelectElement(Element);
                // Clearing happens before the lookup, so a missing value throws with nothing
                // selected, and StopHighlight is not reached.
                select.DeselectAll();
                // The first option wins when several share the same normalized text.
                var e = select.Options.FirstOrDefault(o => NormalizeSpace(o.Text) == value);
                if (e == null)
                {
                    throw new KeyNotFoundException("Could not find item with text = " + value + " in listbox.");
                }
                e.Click();
                StopHighlight();
            }
        }

        /// <summary>
        /// With partialText, matches any option whose raw text contains the value, which is
        /// case-sensitive and not normalized; else the exact match of Enter(value).
        /// </summary>
        public override void Enter(string value, bool partialText)
        {
            if (value != null)
            {
                WaitForElementClickable();
                MoveToElement();
                StartHighlight();
                var select = new OpenQA.Selenium.Support.UI.SelectElement(Element);
                select.DeselectAll();
                // For example, value "App" with partialText matches raw text "Apple"; without
                // partialText it matches only an option whose normalized text equals "App".
                var e = select.Options.FirstOrDefault(s => partialText ? s.Text.Contains(value) : NormalizeSpace(s.Text) == value);
                if (e == null)
                {
                    throw new KeyNotFoundException("Could not find item with text = " + value + " in listbox.");
                }
                e.Click();
                StopHighlight();
            }
        }

        /// <summary>
        /// Select an item from the dropdown box with a given string.
        /// </summary>
        /// <param name="listOfValues">List of strings containing the text of the items to be selected.</param>
        public virtual void Enter(List<string> listOfValues)
        {
            if (listOfValues != null)
            {
                WaitForElementClickable();
                MoveToElement();
                StartHighlight();
                var select = new OpenQA.Selenium.Support.UI.SelectElement(Element);
                select.DeselectAll();
                // Values are clicked in list order. An empty list only clears the selection, and a
                // missing value throws after the earlier ones have been clicked.
                foreach (var value in listOfValues)
                {
                    var e = select.Options.FirstOrDefault(o => NormalizeSpace(o.Text) == value);
                    if (e == null)
                    {
                        throw new KeyNotFoundException("Could not find item with text = " + value + " in listbox.");
                    }
                    e.Click();
                }
                StopHighlight();
            }
        }

        /// <summary>
        /// Return the text items from the AllSelected Items from a Select Element
        /// </summary>
        public override string Value
        {
            get
            {
                try
                {
                    var select = new OpenQA.Selenium.Support.UI.SelectElement(Element);
                    if (select.AllSelectedOptions != null)
                    {
                        // For example, selected options "Red" and "Blue" give "Red#Blue", and no
                        // selection gives an empty string.
                        return string.Join("#", select.AllSelectedOptions.Select(o => NormalizeSpace(o.Text)).ToList());
                    }
                }
                catch
                {
                }
                // Null is returned when reading fails, for instance when SelectElement rejects an
                // element that is not a select.
                return null;
            }
            set
            {
                // The whole string is matched as one option text, so "Red#Blue" is not split back
                // into two options.
                Enter(value);
            }
        }
    }
}
