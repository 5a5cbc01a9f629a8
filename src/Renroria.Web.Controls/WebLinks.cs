/*
 * Clicks, in order, each link named in a semicolon-separated list, locating each one by its exact
 * link text. Since it stands for no single element, element lookups, Text and highlighting are
 * stubbed to null or no-ops, and Enabled and IsPresent report true.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    public class WebLinks : WebControl
    {
        public WebLinks(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }

        public string ListOfLinkTexts { get; set; }

        public override void Click()
        {
            // Splitting on "; " before ";" drops the space after a separator: "Home; About;Help"
            // gives Home, About, Help, and empty pieces are skipped. ListOfLinkTexts must be set
            // before Click.
            foreach (string linkText in ListOfLinkTexts.Split(new[] { "; ", ";" },
                StringSplitOptions.RemoveEmptyEntries).ToList())
            {
                new WebLink(Driver, By.LinkText(linkText)).Click();
            }
        }

        public override IWebElement Element { get { return null; } }

        public override string Text { get { return null; } }

        public override bool Enabled { get { return true; } }

        public override bool IsPresent { get { return true; } }

        protected override IWebElement FindElement(By by)
        {
            return null;
        }

        protected override IEnumerable<IWebElement> FindElements(By by)
        {
            return null;
        }

        protected override void StartHighlight()
        {
        }

        protected override void StopHighlight()
        {
        }
    }
}
