/*
 * Carries out one scripted browser step against a Selenium driver, using a locator, action and
 * value read from XML attributes. Action strings match exactly and case-sensitively. "waitfor",
 * "wait" and "back" run without an element lookup. Every other action first finds an element by
 * XPath. Execute never reads the enrollReference flag.
 */
using System.Threading;
using System.Xml;
using System.Xml.Serialization;
using OpenQA.Selenium;
using OpenQA.Selenium.Interactions;

namespace Renroria.Web.Crawler
{
  public class CrawlerConfigurationSequenceStep
  {
    private string locator;
    private string action;
    private string value;
    private bool enrollReference;

    [XmlAttribute("locator")]
    public string Locator
    {
      get
      {
        return this.locator;
      }
      set
      {
        this.locator = value;
      }
    }

    [XmlAttribute("action")]
    public string Action
    {
      get
      {
        return this.action;
      }
      set
      {
        this.action = value;
      }
    }

    [XmlAttribute("value")]
    public string Value
    {
      get
      {
        return this.value;
      }
      set
      {
        this.value = value;
      }
    }

    [XmlAttribute("enrollReference")]
    public bool EnrollRefenrence
    {
      get
      {
        return this.enrollReference;
      }
      set
      {
        this.enrollReference = value;
      }
    }

    public void Execute(IWebDriver driver)
    {
      if (this.Action == "waitfor")
      {
        // A null Value falls back to 60000. A non-numeric Value makes int.Parse throw before any
        // waiting happens.
        WebDriverUtilities.WaitForExpectedCondition(driver, By.XPath(this.Locator), this.Value != null ? int.Parse(this.Value) : 60000);
      }
      else if (this.Action == "wait")
      {
        // Thread.Sleep takes milliseconds. A null or non-numeric Value makes int.Parse throw.
        Thread.Sleep(int.Parse(this.Value));
      }
      else if (this.Action == "back")
      {
        driver.Navigate().Back();
      }
      else
      {
        // The lookup runs even for unrecognised actions, so a missing element throws before those
        // actions return.
        IWebElement element = driver.FindElement(By.XPath(this.Locator));
        string action = this.Action;
        if (action != null)
        {
          if (!(action == "click"))
          {
            if (!(action == "rightclick"))
            {
              // Unknown actions return here and do nothing.
              if (action != "sendkeys")
                return;
            }
            else
            {
              new Actions(driver).MoveToElement(element).ContextClick().Build().Perform();
              return;
            }
          }
          else
          {
            new Actions(driver).MoveToElement(element).Click().Build().Perform();
            return;
          }
          // Reached only for "sendkeys": the click focuses the field, then existing text is
          // cleared and Value is typed.
          new Actions(driver).MoveToElement(element).Click().Build().Perform();
          element.Clear();
          element.SendKeys(this.Value);
        }
      }
    }
  }
}
