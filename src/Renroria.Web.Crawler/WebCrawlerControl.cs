/*
 * Defines page controls that are found by an XPath and created from a class name at run time.
 * GetInstanceOfCrawlerControl looks up a loaded type by its simple name and builds it through its
 * parameterless constructor, and the caller then sets the string properties. Navigate checks the
 * page for a clickable match to XPath, clicks it and reports whether it did.
 */
namespace Renroria.Web.Crawler
{
    using System;
    using OpenQA.Selenium;
    using OpenQA.Selenium.Interactions;
    using OpenQA.Selenium.Support.UI;
    
    /// <summary>
    /// Subclasses supply GetLocator, but Navigate and IsControlClickable search for the XPath
    /// property, not the locator.
    /// </summary>
    public abstract class WebCrawlerControl {
        
        #region Attributes
        
            private string pageId;
        
            private string pane;
        
            private string xpath;
        
            private string text;
        
            private string href;

        #endregion
        
        #region Properties
        
            public string PageId {
                get {
                    return pageId;
                } set {
                    this.pageId = value;
                }
            }
        
            public string Pane {
                get {
                    return pane;
                } set {
                    this.pane = value;
                }
            }
            
            public string XPath {
                get {
                    return xpath;
                } set {
                    this.xpath = value;
                }
            }
        
            public string Text {
                get {
                    return text;
                } set {
                    this.text = value;
                }
            }
        
            public string Href {
                get {
                    return href;
                } set {
                    this.href = value;
                }
            }
        #endregion

        #region Methods

        public abstract string GetLocator();
                
        /// <summary>
        /// The cast fails for a type that does not derive from this class.
        /// </summary>
        public static WebCrawlerControl Instantiate(Type type) {
            return (WebCrawlerControl)type.GetConstructor(Type.EmptyTypes).Invoke(null);
        }
        
        public static WebCrawlerControl GetInstanceOfCrawlerControl(string configControl) {
            
            // Matching is on the simple name only, so the first type with that name in the first
            // assembly scanned wins, whatever its namespace.
            Type controlClass = GetTypeOfControlClassByName(configControl);
            if (controlClass == null) {
                 throw new ArgumentException("No such control: " + configControl);
            }
            
            return Instantiate(controlClass);                        
        }
        
        private static Type GetTypeOfControlClassByName(string className) {
            foreach (var asm in AppDomain.CurrentDomain.GetAssemblies())
            {
                foreach (var type in asm.GetTypes())
                {
                    if (type.Name.Equals(className))
                    {
                        return type;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Href is left out of the hash, and null parts concatenate as empty text: PageId "p1",
        /// Pane null, XPath "//a" and Text "Home" hash the string "p1//aHome".
        /// </summary>
        public override int GetHashCode()
        {
            return (PageId + Pane + XPath + Text).GetHashCode();    
        }

        /// <summary>
        ///     Navigate to control target. 
        /// </summary>
        public virtual bool Navigate(IWebDriver driver)
        {
            if (IsControlClickable(driver))
            {
                IWebElement element = driver.FindElement(By.XPath(XPath));
                new Actions(driver).MoveToElement(element).Click(element).Build().Perform();   
                
                return true;
            }

            return false;
                
        }

        public bool IsControlClickable(IWebDriver driver) {
            // The element count is checked first, so a page with no match returns false at once.
            // Only after that does the clickable condition run, and it yields null when the
            // element is not visible and enabled.
            return (driver.FindElements(By.XPath(XPath)).Count != 0 && (ExpectedConditions.ElementToBeClickable(By.XPath(XPath))(driver) != null));
        }
        
        #endregion
    }
}
