using HtmlAgilityPack;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;

namespace Renroria.Web.HtmlUtilityPack
{
    public static class HtmlUtilities
    {
        /// <summary>
        /// Percentage cutoff shared by every caller. Id, name and label values whose digit share is
        /// at or above it are not used. Changing it affects all later calls.
        /// </summary>
        public static int thresholdOfDigits = 50;

        public static HtmlDocument GetHtmlDocument(string html)
        {
            HtmlDocument result = new HtmlDocument();
            // HtmlNode.ElementsFlags is a static table shared by the whole process. Removing
            // "form" makes the parser nest a form's fields inside the form node instead of
            // emitting them as siblings. The change persists for every document parsed afterwards,
            // not only this one.
            HtmlNode.ElementsFlags.Remove("form");
            // Nested-tag fixing applies only to documents built here. GetHtmlNodeUniqueLocatorId
            // and GetHtmlNodeTitle load without it, so node paths can differ between the two
            // parses.
            result.OptionFixNestedTags = true;
            result.LoadHtml(html);
            return result;
        }

        public static bool IsHtmlNodeButton(HtmlNode node)
        {
            if (node.Name == "button")
            {
                return true;
            }
            if (node.Name == "input")
            {
                string attributeValue = node.GetAttributeValue("type", (string) null);
                if (attributeValue != null)
                {
                    if (attributeValue == "button" || attributeValue == "submit" || attributeValue == "reset")
                        return true;
                }
            }
            return false;
        }

        public static bool IsHtmlNodeLink(HtmlNode node)
        {
            if (node.Name == "a")
            {
                return true;
            }
            return false;
        }

        public static bool IsHtmlNodeTable(HtmlNode node)
        {
            if (node.Name == "table")
            {
                return true;
            }
            return false;
        }

        public static bool IsHtmlNodeComboBox(HtmlNode node)
        {
            if (node.Name == "select")
            {
                return true;
            }
            return false;
        }

        public static string GetHtmlDocumentTitle(string html)
        {
            HtmlDocument htmlDocument = new HtmlDocument();
            htmlDocument.LoadHtml(html);
            HtmlNode htmlNode = htmlDocument.DocumentNode.SelectSingleNode("//title");
            if (htmlNode != null)
            {
                return HtmlUtilities.GetHtmlNodeInnerText(htmlNode);
            }
            return (string) null;
        }

        public static string GetHtmlNodeInnerText(HtmlNode node)
        {
            try
            {
                // Any exception, including a null node, yields null rather than propagating.
                return HtmlUtilities.DecodeAndTrimHtmlNodeText(node.InnerText);
            }
            catch (Exception)
            {
                return (string) null;
            }
        }

        public static string DecodeAndTrimHtmlNodeText(string value)
        {
            // Comments are stripped before decoding, so text such as "&lt;!--" that only becomes a
            // comment marker after decoding is kept as text.
            value = Regex.Replace(value, "<!--((.|\\n)*?)-->", " ");
            value = WebUtility.HtmlDecode(value).Trim();
            // Collapses any run of two or more whitespace characters to one space. For example
            // "Save \n\t Item" becomes "Save Item".
            value = Regex.Replace(value, "\\s{2,}|\\u0020", " ").Trim();
            return value;
        }

        public static string FormatXPath(string xpath, HtmlDocument doc)
        {
            HtmlNode documentNode = doc.DocumentNode;
            if (documentNode != null)
            {
                HtmlNode htmlNode1 = documentNode.SelectSingleNode(xpath);
                if (htmlNode1 != null)
                {
                    HtmlNode htmlNode2 = htmlNode1.ParentNode;
                    // Walks up to the nearest ancestor carrying an id. For /html/body/div[2]/span
                    // with div[2] id="main", the result is //div[@id='main']/span. Without such an
                    // ancestor the xpath is returned unchanged.
                    while (htmlNode2 != null && htmlNode2.Attributes["id"] == null)
                        htmlNode2 = htmlNode2.ParentNode;
                    if (htmlNode2 != null)
                        return xpath.Replace(htmlNode2.XPath, string.Format("//{0}[@id={1}]", (object) htmlNode2.Name, (object) GetXPathLiteral(htmlNode2.Attributes["id"].Value)));
                }
            }
            return xpath;
        }

        public static bool IsHtmlNodeVisible(HtmlNode node)
        {
            HtmlAttribute attribute = node.Attributes["style"];
            bool flag = false;
            // A node counts as visible only when its own style and the style of every ancestor up
            // to the document node pass the check.
            if (attribute == null || HtmlUtilities.GetHtmlNodeStyleVisibility(attribute.Value))
                flag = true;
            if (flag && node.ParentNode != null)
                return HtmlUtilities.IsHtmlNodeVisible(node.ParentNode);
            return flag;
        }

        public static bool GetHtmlNodeStyleVisibility(string style)
        {
            if (string.IsNullOrWhiteSpace(style))
                return true;
            Dictionary<string, string> mapOfHtmlNodeStyles = HtmlUtilities.GetMapOfHtmlNodeStyles(style);
            if (mapOfHtmlNodeStyles.ContainsKey("display"))
            {
                string str = mapOfHtmlNodeStyles["display"];
                if (str != null && str == "none")
                    return false;
            }
            if (mapOfHtmlNodeStyles.ContainsKey("visibility"))
            {
                string str = mapOfHtmlNodeStyles["visibility"];
                if (str != null && str == "hidden")
                    return false;
            }
            return true;
        }

        public static Dictionary<string, string> GetMapOfHtmlNodeStyles(string style)
        {
            Dictionary<string, string> dictionary = new Dictionary<string, string>();
            // All whitespace is removed first, so "display : none" and "display:none" give the
            // same entry.
            string input = Regex.Replace(style, "\\s+", "");
            char[] chArray = new char[1] { ';' };
            foreach (string str in input.Split(chArray, StringSplitOptions.RemoveEmptyEntries))
            {
                if (str.Contains(":"))
                {
                    string[] strArray = str.Split(':');
                    // Only the first declaration of a property is kept. Splitting on ':' keeps
                    // only the part between the first and second colon as the value.
                    if (!dictionary.ContainsKey(strArray[0]))
                        dictionary.Add(strArray[0], strArray[1]);
                }
            }
            return dictionary;
        }

        /// <summary>
        /// Produces a path relative to basePath whose last step is replaced by the node's position
        /// among all sibling nodes, text nodes included. With basePath /html/body, node
        /// /html/body/div/p[2] and p[2] as the fifth child node, the result is /div[Node0004].
        /// </summary>
        public static string GetHtmlNodeSortedXPath(HtmlNode node, string basePath)
        {
            string str = node.XPath.Replace(basePath, "");
            int num1 = 0;
            // The node must have a parent; a root node throws here.
            foreach (HtmlNode htmlNode in (IEnumerable<HtmlNode>) node.ParentNode.ChildNodes)
            {
                if (htmlNode == node)
                {
                    // A relative path without '/' is left without the [NodeN] step.
                    if (!str.Contains('/'))
                        break;
                    str = str.Substring(0, str.LastIndexOf('/'));
                    str = str + "[Node" + num1.ToString("D4") + "]";
                    break;
                }
                ++num1;
            }
            // Pads every index to four digits so string ordering puts [0002] before [0010].
            return Regex.Replace(str, @"\[(\d+)\]", match => "[" + int.Parse(match.Groups[1].Value).ToString("D4") + "]");
        }

        public static string GetIndexOfNodeWithTag(HtmlNode node, string tag)
        {
            char[] chArray = new char[1] { '/' };
            string[] strArray = node.XPath.Split(chArray);
            for (int index = strArray.Length - 1; index >= 0; --index)
            {
                // Prefix match, so tag "t" also matches "tr" or "table". Searching from the end
                // returns the deepest matching step. "tr[3]" gives "3", and a step without an
                // index gives an empty string.
                if (strArray[index].StartsWith(tag))
                    return Regex.Match(strArray[index], "\\d+").Value;
            }
            return (string) null;
        }

        public static string GetHtmlNodeSelectOptions(HtmlNode node)
        {
            if (node.Name == "select")
            {
                HtmlNodeCollection htmlNodeCollection = node.SelectNodes(".//option");
                if (htmlNodeCollection != null)
                {
                    List<string> list = new List<string>();
                    foreach (HtmlNode htmlNode in (IEnumerable<HtmlNode>) htmlNodeCollection)
                    {
                        string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(htmlNode);
                        if (htmlNodeInnerText != null)
                            list.Add(htmlNodeInnerText);
                    }
                    // Options are joined with ';' and empty texts are skipped. A select with no
                    // option descendants returns null, not an empty string.
                    return string.Join(";", list.Where<string>(s => !string.IsNullOrEmpty(s))).Trim().Trim(';');
                }
            }
            return (string) null;
        }

        /// <summary>
        /// patterns is a ';'-separated list tried in order. The first pattern whose query finds
        /// exactly one node is returned. Lowercase "id" or "name" means the value is unique in the
        /// whole document. Uppercase "ID" or "NAME" means it is unique only under the xpath scope,
        /// matching the separate branches in GetHtmlNodeUniqueLocatorIdDescriptor. An entry
        /// containing ',' builds one predicate joined with "and".
        /// </summary>
        public static string GetHtmlNodeUniqueLocatorId(string html, HtmlNode node, string patterns, string xpath)
        {
            // The page is reparsed, so node must come from an equivalent parse of the same html
            // for its values to match.
            HtmlDocument htmlDocument = new HtmlDocument();
            HtmlNode.ElementsFlags.Remove("form");
            htmlDocument.LoadHtml(html);
            char[] chArray1 = new char[1] { ';' };
            foreach (string str1 in patterns.Split(chArray1, StringSplitOptions.RemoveEmptyEntries))
            {
                if (str1 == "id" || str1 == "name")
                {
                    string attributeValue = node.GetAttributeValue(str1, (string) null);
                    // Values with a high digit share are not used as locators. "item12345" has 5
                    // of 9 characters as digits, which is 55 percent, so it is skipped at the
                    // default cutoff of 50.
                    if (!string.IsNullOrEmpty(attributeValue) && HtmlUtilities.GetPercentageOfDigits(attributeValue) < HtmlUtilities.thresholdOfDigits)
                    {
                        if (htmlDocument.DocumentNode.SelectNodes("//*[@" + str1 + "=" + GetXPathLiteral(attributeValue) + "]")?.Count == 1)
                            return str1;
                        HtmlNodeCollection htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//*[@" + str1 + "=" + GetXPathLiteral(attributeValue) + "]");
                        if (htmlNodeCollection != null && htmlNodeCollection.Count == 1)
                            return str1.ToUpper();
                    }
                }
                else if (str1 == "text")
                {
                    string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                    if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    {
                        // Text that makes the XPath expression invalid throws. The exception is
                        // swallowed and the next pattern is tried.
                        try
                        {
                            HtmlNodeCollection htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[normalize-space()=" + GetXPathLiteral(htmlNodeInnerText) + "]");
                            if (htmlNodeCollection != null && htmlNodeCollection.Count == 1)
                                return str1;
                            // A second attempt uses the HTML-encoded text, for documents whose
                            // text nodes still hold entity forms.
                            htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[normalize-space()=" + GetXPathLiteral(WebUtility.HtmlEncode(htmlNodeInnerText)) + "]");
                            if (htmlNodeCollection != null)
                            {
                                if (htmlNodeCollection.Count == 1)
                                    return str1;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (str1 == "linktext")
                {
                    // Uses decoded raw InnerText without comment removal or whitespace collapsing,
                    // searched across the whole document rather than under xpath.
                    string input = WebUtility.HtmlDecode(node.InnerText).Trim();
                    if (!string.IsNullOrEmpty(input))
                    {
                        try
                        {
                            if (htmlDocument.DocumentNode.SelectNodes("//" + node.Name + "[normalize-space()=" + GetXPathLiteral(input) + "]")?.Count == 1)
                                return str1;
                        }
                        catch (Exception)
                        {
                        }
                    }
                    string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                    if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    {
                        // When the link-text match fails, a unique scoped text match is reported
                        // as "text", not "linktext".
                        string str2 = "text";
                        try
                        {
                            HtmlNodeCollection htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[normalize-space()=" + GetXPathLiteral(htmlNodeInnerText) + "]");
                            if (htmlNodeCollection != null && htmlNodeCollection.Count == 1)
                                return str2;
                            htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[normalize-space()=" + GetXPathLiteral(WebUtility.HtmlEncode(htmlNodeInnerText)) + "]");
                            if (htmlNodeCollection != null)
                            {
                                if (htmlNodeCollection.Count == 1)
                                    return str2;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (str1 == "href")
                {
                    string attributeValue = node.GetAttributeValue(str1, (string) null);
                    if (!string.IsNullOrEmpty(attributeValue))
                    {
                        try
                        {
                            HtmlNodeCollection htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[@" + str1 + "=" + GetXPathLiteral(attributeValue) + "]");
                            if (htmlNodeCollection != null)
                            {
                                if (htmlNodeCollection.Count == 1)
                                    return str1;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (str1 == "dot")
                {
                    string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                    if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    {
                        try
                        {
                            if (htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[.=" + GetXPathLiteral(htmlNodeInnerText) + "]")?.Count == 1)
                                return str1;
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (str1 == "partialdot")
                {
                    string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                    if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    {
                        try
                        {
                            if (htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[contains(., " + GetXPathLiteral(htmlNodeInnerText) + ")]")?.Count == 1)
                                return str1;
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else
                {
                    List<string> collection = new List<string>();
                    char[] chArray2 = new char[1] { ',' };
                    // Each comma-separated part adds one predicate. Parts with no value on the
                    // node are dropped, so the query can end up with fewer conditions than
                    // requested.
                    foreach (string pattern1 in str1.Split(chArray2, StringSplitOptions.RemoveEmptyEntries))
                    {
                        string attributeValueComposite = HtmlUtilities.GetHtmlNodeUniqueLocatorIdAttributeValueComposite(node, pattern1);
                        if (!string.IsNullOrEmpty(attributeValueComposite))
                            collection.Add(attributeValueComposite);
                    }
                    if (collection.Count > 0)
                    {
                        string str2 = string.Join(" and ", (IEnumerable<string>) collection);
                        try
                        {
                            if (htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[" + str2 + "]")?.Count == 1)
                                return str1;
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            return (string) null;
        }

        /// <summary>
        /// An XPath string literal for any text: single quotes around text without one, double
        /// quotes around text without one, else a concat() of both kinds.
        /// </summary>
        public static string GetXPathLiteral(string value)
        {
            if (!value.Contains("'"))
                return "'" + value + "'";
            if (!value.Contains("\""))
                return "\"" + value + "\"";
            return "concat('" + value.Replace("'", "', \"'\", '") + "')";
        }

        /// <summary>
        /// The text escaped for a C# string literal of the generated code.
        /// </summary>
        public static string GetCSharpString(string value)
        {
            return value.Replace("\\", "\\\\").Replace("\"", "\\\"");
        }

        public static int GetPercentageOfDigits(string value)
        {
            if (string.IsNullOrEmpty(value))
                return 0;
            int num1 = value.Count<char>(new Func<char, bool>(char.IsDigit));
            if (num1 == 0)
                return 0;
            // Truncates toward zero. "a1b2" gives 50, and "ab1" gives 33.
            return (int) ((double) num1 / (double) value.Length * 100.0);
        }

        public static string GetAbsoluteXPath(string xpath, string html)
        {
            if (string.IsNullOrEmpty(xpath))
                return (string) null;
            HtmlDocument htmlDocument = HtmlUtilities.GetHtmlDocument(html);
            if (htmlDocument.DocumentNode != null)
            {
                // Returns the absolute path of the first match. When nothing matches, the input
                // xpath is returned unchanged.
                HtmlNode htmlNode = htmlDocument.DocumentNode.SelectSingleNode(xpath);
                if (htmlNode != null)
                    return htmlNode.XPath;
            }
            return xpath;
        }

        public static string GetHtmlNodeLabel(string html, HtmlNode node)
        {
            if (node != null)
            {
                string attributeValue = node.GetAttributeValue("id", (string) null);
                if (!string.IsNullOrEmpty(attributeValue))
                {
                    HtmlDocument htmlDocument = HtmlUtilities.GetHtmlDocument(html);
                    if (htmlDocument.DocumentNode != null)
                    {
                        // Takes the first label whose for attribute equals the node's id. Label
                        // text with a high digit share is ignored.
                        HtmlNode htmlNode = htmlDocument.DocumentNode.SelectSingleNode("//label[@for=" + GetXPathLiteral(attributeValue) + "]");
                        if (htmlNode != null)
                        {
                            string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(htmlNode);
                            if (!string.IsNullOrEmpty(htmlNodeInnerText) && HtmlUtilities.GetPercentageOfDigits(htmlNodeInnerText) < HtmlUtilities.thresholdOfDigits)
                                return htmlNodeInnerText;
                        }
                    }
                }
            }
            return (string) null;
        }

        public static string GetHtmlNodeUniqueLocatorIdDescriptor(HtmlNode node, string pattern, string xpath)
        {
            if (string.IsNullOrEmpty(pattern))
                return (string) null;
            // The xpath is embedded inside a double-quoted string in the generated locator code,
            // so its quotes are escaped.
            if (!string.IsNullOrEmpty(xpath))
                xpath = xpath.Replace("\"", "\\\"");
            if (pattern == "id")
            {
                string attributeValue = node.GetAttributeValue(pattern, (string) null);
                if (!string.IsNullOrEmpty(attributeValue))
                    return string.Format("By.Id(\"{0}\")", (object) GetCSharpString(attributeValue));
            }
            else if (pattern == "name")
            {
                string attributeValue = node.GetAttributeValue(pattern, (string) null);
                if (!string.IsNullOrEmpty(attributeValue))
                    return string.Format("By.Name(\"{0}\")", (object) GetCSharpString(attributeValue));
            }
            else if (pattern == "ID")
            {
                string attributeValue = node.GetAttributeValue(pattern, (string) null);
                if (!string.IsNullOrEmpty(attributeValue))
                    return string.Format("By.XPath(\"{0}//{1}[@id={2}]\")", (object) xpath, (object) node.Name, (object) GetCSharpString(GetXPathLiteral(attributeValue.Trim())));
            }
            else if (pattern == "NAME")
            {
                string attributeValue = node.GetAttributeValue(pattern, (string) null);
                if (!string.IsNullOrEmpty(attributeValue))
                    return string.Format("By.XPath(\"{0}//{1}[@name={2}]\")", (object) xpath, (object) node.Name, (object) GetCSharpString(GetXPathLiteral(attributeValue.Trim())));
            }
            else if (pattern == "text")
            {
                string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    return string.Format("By.XPath(\"{0}//{1}[normalize-space()={2}]\")", (object) xpath, (object) node.Name, (object) GetCSharpString(GetXPathLiteral(htmlNodeInnerText)));
            }
            else if (pattern == "dot")
            {
                string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    return string.Format("By.XPath(\"{0}//{1}[.={2}]\")", (object) xpath, (object) node.Name, (object) GetCSharpString(GetXPathLiteral(htmlNodeInnerText)));
            }
            else if (pattern == "partialdot")
            {
                string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    return string.Format("By.XPath(\"{0}//{1}[contains(., {2})]\")", (object) xpath, (object) node.Name, (object) GetCSharpString(GetXPathLiteral(htmlNodeInnerText)));
            }
            else if (pattern == "linktext")
            {
                string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    return string.Format("By.LinkText(\"{0}\")", (object) GetCSharpString(htmlNodeInnerText.Trim()));
            }
            else if (pattern == "href")
            {
                string attributeValue = node.GetAttributeValue("href", (string) null);
                if (!string.IsNullOrEmpty(attributeValue))
                {
                    // Restores "&amp;" to "&" so the generated locator matches the href as a
                    // browser reports it.
                    string str = attributeValue.Replace("&amp;", "&");
                    return string.Format("By.XPath(\"{0}//a[@href={1}]\")", (object) xpath, (object) GetCSharpString(GetXPathLiteral(str.Trim())));
                }
            }
            else
            {
                List<string> collection = new List<string>();
                char[] chArray = new char[1] { ',' };
                foreach (string pattern1 in pattern.Split(chArray, StringSplitOptions.RemoveEmptyEntries))
                {
                    string attributeValueComposite = HtmlUtilities.GetHtmlNodeUniqueLocatorIdAttributeValueComposite(node, pattern1);
                    if (!string.IsNullOrEmpty(attributeValueComposite))
                        collection.Add(attributeValueComposite);
                }
                if (collection.Count > 0)
                {
                    string str = string.Join(" and ", (IEnumerable<string>) collection);
                    return string.Format("By.XPath(\"{0}//{1}[{2}]\")", (object) xpath, (object) node.Name, (object) GetCSharpString(str));
                }
            }
            return (string) null;
        }

        public static string GetHtmlNodeUniqueLocatorIdValues(HtmlNode node, string pattern)
        {
            if (string.IsNullOrEmpty(pattern))
                return (string) null;
            // Lowercasing maps "ID" and "NAME" onto the ordinary id and name attributes.
            string lower = pattern.ToLower();
            List<string> list = new List<string>();
            char[] chArray = new char[1] { ',' };
            foreach (string str in lower.Split(chArray, StringSplitOptions.RemoveEmptyEntries))
            {
                string text;
                if (str == "text" || str == "linktext" || str == "dot" || str == "partialdot")
                {
                    text = HtmlUtilities.GetHtmlNodeInnerText(node);
                }
                else
                {
                    text = node.GetAttributeValue(str, (string) null);
                }
                if (!string.IsNullOrEmpty(text))
                    list.Add(text);
            }
            // Values are joined with single spaces. When no part yields a value, null is returned.
            if (list.Count > 0)
                return string.Join(" ", (IEnumerable<string>) list);
            return (string) null;
        }

        /// <summary>
        /// Returns one XPath predicate for a single pattern, or null when the node has no value for
        /// it. Callers drop null results before joining with "and".
        /// </summary>
        private static string GetHtmlNodeUniqueLocatorIdAttributeValueComposite(HtmlNode node, string pattern)
        {
            string str1 = (string) null;
            string str2 = (string) null;
            if (pattern == "text")
            {
                str1 = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(str1))
                    str2 = "text()=" + GetXPathLiteral(str1);
            }
            else if (pattern == "dot")
            {
                str1 = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(str1))
                    str2 = ".=" + GetXPathLiteral(str1);
            }
            else if (pattern == "partialdot")
            {
                str1 = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(str1))
                    str2 = "contains(., " + GetXPathLiteral(str1) + ")";
            }
            else
            {
                str1 = node.GetAttributeValue(pattern, (string) null);
                if (!string.IsNullOrEmpty(str1))
                    str2 = "@" + pattern + "=" + GetXPathLiteral(str1);
            }
            return str2;
        }
    }
}
