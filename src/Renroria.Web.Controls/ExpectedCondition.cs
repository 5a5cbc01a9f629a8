/*
 * Supplies driver predicates meant to be polled until they return true: one checks that the page's
 * document.readyState is "complete", the other that an element is shown, enabled and actually
 * accepts a click.
 */
using System;
using OpenQA.Selenium;
using OpenQA.Selenium.Interactions;

namespace Renroria.Web.Controls
{
    public static class ExpectedCondition
    {
        public static Func<IWebDriver, bool> DocumentIsComplete => driver =>
        {
            if (driver == null)
            {
                throw new ArgumentNullException();
            }
            try
            {
                // The driver must also implement IJavaScriptExecutor, because the cast is not
                // guarded.
                return ((IJavaScriptExecutor) driver).ExecuteScript("return document.readyState").Equals("complete");
            }
            catch (InvalidOperationException)
            {
                return false;
            }
            catch (UnhandledAlertException)
            {
                // An open alert blocks script execution, so it counts as complete and the wait
                // ends instead of polling until timeout.
                return true;
            }
        };
        public static Func<IWebDriver, bool> ElementToBeClickableAtLocation(IWebElement element)
        {
            return driver =>
            {
                try
                {
                    if ((element == null) || !element.Displayed || !element.Enabled)
                        return false;

                    try
                    {
                        // The check performs a real click, so a true result means the click has
                        // already happened; any exception from it yields false and the poll
                        // retries.
                        element.Click();
                        return true;
                    }
                    catch
                    {
                        return false;
                    }
                }
                catch (StaleElementReferenceException)
                {
                    return false;
                }
            };
        }
    }
}
