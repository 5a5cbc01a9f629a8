/*
 * Holds one web-control entry as four plain strings: an XPath expression, a type, an attribute and
 * a locator. Nothing here parses or checks them.
 */
namespace Renroria.Web.Enroller
{
    using System;

    public class EnrollerConfigurationWebControl
    {
        /// <summary>
        /// Each field is null until it is assigned. XPath is stored as text and is not compiled or
        /// validated here.
        /// </summary>
        private string xPath;
        private string type;
        private string attribute;
        private string locator;

        public string XPath
        {
            get { return xPath; }
            set { xPath = value; }
        }

        public string Type
        {
            get { return type; }
            set { type = value; }
        }

        public string Attribute
        {
            get { return attribute; }
            set { attribute = value; }
        }

        public string Locator
        {
            get { return locator; }
            set { locator = value; }
        }
    }
}
