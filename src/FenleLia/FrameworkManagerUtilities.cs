using System;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml.XPath;
using Renroria.Web.Enroller;

namespace FenleLia
{
    /// <summary>
    /// Checks of the values the dialogs take, and the layout of their labelled rows.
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

        /// <summary>
        /// Adds a caption and its input control as one row of a dialog; the control is named after
        /// the caption.
        /// </summary>
        internal static void AddRow(Form dialog, string caption, Control control, int row)
        {
            dialog.Controls.Add(new Label { Text = caption, Location = new Point(15, 18 + row * 28), AutoSize = true });
            control.Location = new Point(100, 15 + row * 28);
            control.Size = new Size(340, 20);
            control.Name = caption;
            dialog.Controls.Add(control);
        }
    }
}
