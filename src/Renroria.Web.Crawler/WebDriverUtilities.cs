/*
 * These methods block the caller until a page condition holds, polling through WebDriverWait with
 * a timeout in milliseconds. Each wait turns any exception, including its timeout, into an
 * ExpectedConditionException and drops the original. ExpectedCondition holds script-based
 * predicates for document loading and jQuery activity. A script call that throws
 * InvalidOperationException counts as not ready, so polling goes on.
 */
namespace Renroria.Web.Crawler
{
    using System;
    using OpenQA.Selenium;
    using OpenQA.Selenium.Support.UI;

   public partial class WebDriverUtilities
    {
        /// <summary>
        /// Waits until an element matching the locator is visible. The default of 60000 ms is one
        /// minute, and the error message names the locator.
        /// </summary>
        public static void WaitForExpectedCondition(IWebDriver driver, By locator, int timeOut = 60000)
        {
            try {
                new WebDriverWait(driver, TimeSpan.FromMilliseconds(timeOut)).Until(ExpectedConditions.ElementIsVisible(locator));   
            } catch (Exception) {
                throw new ExpectedConditionException(string.Format("Wait for expected condition '{0}' has failed...", locator.ToString()));
            }
        }

        /// <summary>
        ///     Waits for the document to finish loading, 
        ///     within a timeout.
        /// </summary>
        public static void WaitForDocumentCompleted(IWebDriver driver, int timeOut = 30*1000)
        {
            try
            {
                // The default timeout of 30*1000 gives 30000 ms, which is thirty seconds.
                new WebDriverWait(driver, TimeSpan.FromMilliseconds(timeOut)).Until(WebDriverUtilities.ExpectedCondition.DocumentIsComplete);
            }
            catch (Exception)
            {
                throw new ExpectedConditionException(string.Format("Wait for document completed has failed...", string.Empty));
            }
        }

         /// <summary>
         ///     Waits for jQuery to finish all its transactions before continuing. 
         /// </summary>
         public static void WaitForJQueryCompleted(IWebDriver driver, int timeOut = 10*1000)
         {
             try
             {
                 // The default timeout of 10*1000 ms is ten seconds.
                 new WebDriverWait(driver, TimeSpan.FromMilliseconds(timeOut)).Until(WebDriverUtilities.ExpectedCondition.JQueryCompleted);
             }
             catch (Exception)
             {
                throw new ExpectedConditionException(string.Format("Wait for JQuery completed has failed...", string.Empty));
             }
         }

         /// <summary>
         /// Each property returns a new predicate that needs a driver implementing
         /// IJavaScriptExecutor and throws on a null driver.
         /// </summary>
         public static class ExpectedCondition {

             public static Func<IWebDriver, bool> DocumentIsComplete {
                 get { return driver => {
                     if (driver == null) throw new ArgumentNullException();

                     try
                     {
                         // Only "complete" passes, while "loading" and "interactive" return false
                         // and the wait polls again.
                         return ((IJavaScriptExecutor)driver).ExecuteScript("return document.readyState").Equals("complete");
                     }
                     catch (InvalidOperationException)
                     {
                         return false;
                     }
                 }; }
             }

             public static Func<IWebDriver, bool> JQueryCompleted
             {
                 get
                 {
                     return driver =>
                     {
                         if (driver == null) throw new ArgumentNullException();

                         try
                         {
                             // jQuery.active counts jQuery's pending Ajax requests, so the
                             // predicate turns true once none are outstanding.
                             return (bool)((IJavaScriptExecutor)driver).ExecuteScript("return jQuery.active == 0");
                         }
                         catch (InvalidOperationException)
                         {
                             return false;
                         }
                     };
                 }
             }
         }
    }
}
