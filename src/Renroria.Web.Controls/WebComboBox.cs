/*
 * Drives an HTML select element through Selenium's SelectElement. Enter picks the option whose
 * whitespace-normalized text equals the value, or optionally the first option containing it. Value
 * reads the selected option's normalized text, and Options lists every option's normalized text.
 * Each Enter waits until the element is clickable, moves to it and brackets the pick with
 * highlight calls. A null value is ignored, and a value with no matching option throws
 * KeyNotFoundException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using OpenQA.Selenium;
using OpenQA.Selenium.Support.UI;

namespace Renroria.Web.Controls
{
    public class WebComboBox : WebControl
    {
        public WebComboBox(IWebDriver driver, By locator)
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
            var selectElement = new SelectElement(Element);
            // The value itself is not normalized, so "New  York" with two spaces never matches an
            // option shown as "New York".
            var myElement = selectElement.Options.FirstOrDefault(o => NormalizeSpace(o.Text) == value);
            if (myElement == null)
            {
                throw new KeyNotFoundException($"Could not find item with text = {value} in combobox.");
            }
            myElement.Click();
            StopHighlight();
        }
        public virtual void Enter(string value, bool partialText)
        {
            if (value == null)
            {
                return;
            }
            WaitForElementClickable();
            MoveToElement();
            StartHighlight();
            var selectElement = new SelectElement(Element);
            // With partialText, a substring match on the raw option text, the first option in
            // document order winning; else the exact match of Enter(value).
            var element = selectElement.Options.FirstOrDefault(s => partialText ? s.Text.Contains(value) : NormalizeSpace(s.Text) == value);
            if (element == null)
            {
                throw new KeyNotFoundException($"Could not find item with text = {value} in combobox.");
            }
            element.Click();
            StopHighlight();
        }
        // Gets the selected element's text.
        public override string Value
        {
            get
            {
                // A missing element, a non-select element or no selected option all give null
                // rather than an exception.
                try
                {
                    var element = new SelectElement(Element);
                    if (element.SelectedOption != null)
                    {
                        return NormalizeSpace(element.SelectedOption.Text);
                    }
                }
                catch
                {
                    // ignored
                }
                return null;
            }
            // The setter uses the exact-match Enter, so assigning null does nothing.
            set { Enter(value); }
        }
        public virtual List<string> Options()
        {
            return new SelectElement(Element).Options.Select(o => NormalizeSpace(o.Text)).ToList();
        }
        protected string NormalizeSpace(string value)
        {
            // Runs of two or more whitespace characters and every single space become one space,
            // then the ends are trimmed; "  Red\t\tBlue " becomes "Red Blue", while a lone tab
            // stays.
            return new Regex(@"\s{2,}|\u0020").Replace(value, " ").Trim();
        }
    }
}
