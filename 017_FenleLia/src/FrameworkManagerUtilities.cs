using System;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.XPath;
using Renroria.Web.Enroller;

namespace FenleLia
{
    /// <summary>
    /// Checks of the values the dialogs take.
    /// </summary>
    internal static class FrameworkManagerUtilities
    {
        /// <summary>
        /// The locator keywords the enroller knows beside plain attribute names.
        /// </summary>
        private static readonly string[] attributeKeywords = { "id", "name", "ID", "NAME", "text", "linktext", "href", "dot", "partialdot" };

        internal static bool IsValidCSharpClass(string value)
        {
            return !string.IsNullOrEmpty(value) && EnrollerUtilities.IsValidCSharpClass(value);
        }

        /// <summary>
        /// An absolute address such as "https://www.google.dk".
        /// </summary>
        internal static bool IsValidURI(string value)
        {
            Uri uri;
            return Uri.TryCreate(value, UriKind.Absolute, out uri);
        }

        internal static bool IsValidXPathLocator(string value)
        {
            try
            {
                XPathExpression.Compile(value);
                return true;
            }
            catch (XPathException)
            {
                return false;
            }
        }

        /// <summary>
        /// ';'-separated entries, each a keyword or ','-joined attribute names, as in
        /// "id;name,value". Empty text is valid: the control is then ignored.
        /// </summary>
        internal static bool AreAttributesValid(string value)
        {
            return (value ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).All(entry =>
                attributeKeywords.Contains(entry) || entry.Split(',').All(name => Regex.IsMatch(name, @"^[A-Za-z_][\w.:-]*$")));
        }
    }
}
