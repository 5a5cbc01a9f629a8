/*
 * Drives each web control wrapper through a real browser session on controls.html from TestSite:
 * entering values, reading them back, working a table, taking a screenshot and following links. A
 * second test checks that the controller factory refuses a browser name it does not know.
 */
using System.IO;
using OpenQA.Selenium;
using Renroria.Web.ApplicationControllers;
using Renroria.Web.Controls;
using Xunit;

namespace FenleLia.Tests
{
    public class WebControlTests
    {
        [Fact]
        public void ControlsDriveTheBrowserThroughTheApplicationController()
        {
            using (var site = new TestSite())
            {
                // The null browser name and the true flag are passed as the configuration takes
                // them, and the window size is given as a comma-separated pair.
                var controller = WebApplicationController.CreateApplicationController(new ApplicationControllerConfiguration(null, site.Url + "controls.html", true) { WindowSize = "1024,768" });
                controller.Start();
                // Stop runs in finally so the browser closes even when an assert fails.
                try
                {
                    IWebDriver driver = controller.Driver;
                    // Each wrapper takes only the driver and a locator, so a fresh wrapper over
                    // the same element reads the same value.
                    var name = new WebTextBox(driver, By.Id("name"));
                    name.Enter("Ann");
                    new WebComboBox(driver, By.Id("size")).Enter("Large");
                    var gift = new WebCheckBox(driver, By.Id("gift"));
                    gift.Enter(true);
                    new WebRadioButton(driver, By.Id("express")).Enter(true);
                    var volume = new WebRangeSlider(driver, By.Id("volume"));
                    volume.Enter("2");
                    new WebButton(driver, By.Id("order")).Click();

                    Assert.Equal("Ann", name.Value);
                    Assert.Equal("Large", new WebComboBox(driver, By.Id("size")).Value);
                    Assert.True(gift.Value);
                    Assert.True(new WebRadioButton(driver, By.Id("express")).Value);
                    Assert.Equal("2", volume.Value);
                    // The page is expected to write Ordered plus the entered name into the note
                    // after the order button is clicked.
                    Assert.Equal("Ordered Ann", new WebLabel(driver, By.Id("note")).Value);

                    var table = new WebTable(driver, By.Id("items"));
                    // Records are found by their value in the Name column and read from another
                    // column. A locator with no matching element is expected to report IsPresent
                    // as false rather than throw.
                    Assert.True(table.ContainsRecord("Name", "Pear"));
                    Assert.Equal("3", table.GetRecordText("Name", "Pear", "Price"));
                    Assert.False(new WebLink(driver, By.Id("missing")).IsPresent);

                    string screenshot = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".png");
                    // The screenshot only has to be non-empty, and it is deleted afterwards.
                    controller.SaveScreenShot(screenshot);
                    Assert.True(new FileInfo(screenshot).Length > 0);
                    File.Delete(screenshot);

                    // Activating the Apple record is expected to open the Details page, and the
                    // Products link there to lead back.
                    table.ActivateRecord("Name", "Apple");
                    Assert.Equal("Details", driver.Title);
                    new WebLink(driver, By.LinkText("Products")).Click();
                    Assert.Equal("Products", driver.Title);
                }
                finally
                {
                    controller.Stop();
                }
            }
        }

        [Fact]
        public void AnUnknownBrowserIsRefused()
        {
            // No site is needed here: the factory is expected to throw NotSupportedException with
            // a message that names the browser.
            var exception = Assert.Throws<System.NotSupportedException>(() => WebApplicationController.CreateApplicationController(new ApplicationControllerConfiguration("Opera", "http://127.0.0.1/", true)));
            Assert.Contains("Opera", exception.Message);
        }
    }
}
