using System;
using System.IO;
using System.Threading;
using OpenQA.Selenium;
using OpenQA.Selenium.Chrome;

namespace Renroria.Web.ApplicationControllers
{
    /// <summary>
    /// Starts, holds and stops the browser that the spider and the generated tests drive.
    /// </summary>
    public class WebApplicationController
    {
        /// <summary>
        /// The browser used when the configuration names none.
        /// </summary>
        public const string DefaultBrowser = "Chrome";

        /// <summary>
        /// How long a status message stays on the page, in milliseconds.
        /// </summary>
        private const int MessageBoxTimeout = 2000;

        private readonly ApplicationControllerConfiguration configuration;

        private WebApplicationController(ApplicationControllerConfiguration configuration)
        {
            this.configuration = configuration;
        }

        public IWebDriver Driver { get; private set; }

        /// <summary>
        /// Only builds the controller; no browser starts before Start.
        /// </summary>
        public static WebApplicationController CreateApplicationController(ApplicationControllerConfiguration configuration)
        {
            if (configuration == null)
                throw new ArgumentNullException(nameof(configuration));

            string browser = string.IsNullOrEmpty(configuration.Browser) ? DefaultBrowser : configuration.Browser;
            if (!string.Equals(browser, DefaultBrowser, StringComparison.OrdinalIgnoreCase))
                throw new NotSupportedException($"Browser '{browser}' is not supported - use '{DefaultBrowser}'...");

            return new WebApplicationController(configuration);
        }

        /// <summary>
        /// Starts the browser with the window settings and opens the configured address. The driver
        /// is taken from RENRORIA_CHROMEDRIVER_PATH (a folder) and the browser from
        /// RENRORIA_CHROME_BINARY, else from where Debian's chromium-driver and chromium put them.
        /// </summary>
        public void Start()
        {
            var options = new ChromeOptions();
            options.BinaryLocation = Environment.GetEnvironmentVariable("RENRORIA_CHROME_BINARY") ?? "/usr/bin/chromium";
            options.AddArguments("--no-sandbox", "--disable-gpu", "--disable-quic", "--no-first-run", "--disable-background-networking", "--disable-component-update", "--disable-sync");
            if (configuration.Headless)
                options.AddArgument("--headless");
            if (!string.IsNullOrEmpty(configuration.WindowSize))
                options.AddArgument("--window-size=" + configuration.WindowSize);
            if (!string.IsNullOrEmpty(configuration.WindowPosition))
                options.AddArgument("--window-position=" + configuration.WindowPosition);

            var service = ChromeDriverService.CreateDefaultService(Environment.GetEnvironmentVariable("RENRORIA_CHROMEDRIVER_PATH") ?? "/usr/bin", "chromedriver");
            service.SuppressInitialDiagnosticInformation = true;
            service.HideCommandPromptWindow = true;

            Driver = new ChromeDriver(service, options);
            if (configuration.WindowMaximize)
                Driver.Manage().Window.Maximize();
            if (!string.IsNullOrEmpty(configuration.Url))
                Driver.Navigate().GoToUrl(configuration.Url);
        }

        /// <summary>
        /// Waits the given milliseconds, so the last page stays in view, then ends the browser and
        /// its driver.
        /// </summary>
        public void Stop(int delay = 0)
        {
            if (Driver == null)
                return;

            if (delay > 0)
                Thread.Sleep(delay);

            Driver.Quit();
            Driver = null;
        }

        /// <summary>
        /// Writes a PNG of the current page; an existing file is kept unless overwrite is set. The
        /// folder must exist.
        /// </summary>
        public void SaveScreenShot(string path, bool overwrite = true)
        {
            if (!overwrite && File.Exists(path))
                return;

            File.WriteAllBytes(path, ((ITakesScreenshot)Driver).GetScreenshot().AsByteArray);
        }

        /// <summary>
        /// Shows the message on top of the page and waits, so it is seen and recorded, then removes
        /// it.
        /// </summary>
        public void WaitMessageBox(string message)
        {
            var script = (IJavaScriptExecutor)Driver;
            script.ExecuteScript("var box = document.createElement('div'); box.id = 'renroria-message'; box.textContent = arguments[0];" +
                                 "box.setAttribute('style', 'position: fixed; top: 40%; left: 25%; width: 50%; padding: 20px; z-index: 2147483647; background: #ffffe0; border: 2px solid #333; font: 16px sans-serif; text-align: center;');" +
                                 "document.body.appendChild(box);", message);
            Thread.Sleep(MessageBoxTimeout);
            script.ExecuteScript("var box = document.getElementById('renroria-message'); if (box) box.parentNode.removeChild(box);");
        }
    }
}
