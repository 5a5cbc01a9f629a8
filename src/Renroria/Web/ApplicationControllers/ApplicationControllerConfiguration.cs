namespace Renroria.Web.ApplicationControllers
{
    /// <summary>
    /// What a WebApplicationController starts: the browser, the address it opens and the window.
    /// WindowSize and WindowPosition are "width,height" and "x,y"; empty leaves the browser's own.
    /// </summary>
    public class ApplicationControllerConfiguration
    {
        public ApplicationControllerConfiguration(string browser, string url, bool headless)
        {
            Browser = browser;
            Url = url;
            Headless = headless;
        }

        public string Browser { get; private set; }
        public string Url { get; private set; }
        public bool Headless { get; private set; }
        public string WindowSize { get; set; }
        public string WindowPosition { get; set; }
        public bool WindowMaximize { get; set; }
    }
}
