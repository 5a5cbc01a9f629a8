using OpenQA.Selenium;

namespace Renroria.Web.Controls
{
    /// <summary>
    /// A file input; the entered text is the path of the file to upload.
    /// </summary>
    public class WebFileBox : WebTextBox
    {
        public WebFileBox(IWebDriver driver, By locator)
            : base(driver, locator)
        {
        }
    }
}
