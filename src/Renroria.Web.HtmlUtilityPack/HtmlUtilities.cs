/*
 * Parses HTML with HtmlAgilityPack, classifies nodes as buttons, links, tables or selects, reads
 * their cleaned text and inline-style visibility, and builds XPath and locator strings for them.
 * GetHtmlNodeUniqueLocatorId tries a semicolon-separated list of patterns against a fresh parse of
 * the page and returns the first pattern whose query matches exactly one node, sometimes changed
 * to "ID", "NAME" or "text". GetHtmlNodeUniqueLocatorIdDescriptor and
 * GetHtmlNodeUniqueLocatorIdValues turn such a result into C# By.* source text or into readable
 * values. Both sides quote text through GetXPathLiteral and read text through
 * GetHtmlNodeInnerText. They build composite predicates through the same private helper, so for
 * composite patterns the descriptor repeats the predicate that was checked. Shared state is the
 * public mutable thresholdOfDigits and the library-wide HtmlNode.ElementsFlags, from which two
 * methods remove "form" for every later parse.
 */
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
        /// Percentage from GetPercentageOfDigits at or above which id, name and label texts are
        /// rejected, because the tests use "&lt;". With 50, "item12" (2 of 6 characters, 33)
        /// passes, while "ab12" (exactly 50) and "ab1234" (66) fail. Writing to this static changes
        /// the result for every caller.
        /// </summary>
        public static int thresholdOfDigits = 50;

        /// <summary>
        /// Parses html with nested-tag fixing on, after clearing the form entry from the library's
        /// static element flags.
        /// </summary>
        public static HtmlDocument GetHtmlDocument(string html)
        {
            HtmlDocument result = new HtmlDocument();
            // ElementsFlags is static and shared by every HtmlDocument in the process, so this
            // affects all later parses. Dictionary.Remove on an absent key only returns false, so
            // calling this again does not throw.
            HtmlNode.ElementsFlags.Remove("form");
            result.OptionFixNestedTags = true;
            result.LoadHtml(html);
            return result;
        }

        /// <summary>
        /// True for any button element, and for input elements whose type is exactly "button",
        /// "submit" or "reset". The comparison is case-sensitive, and an input without a type
        /// attribute yields false.
        /// </summary>
        public static bool IsHtmlNodeButton(HtmlNode node)
        {
            if (node.Name == "button")
            {
                return true;
            }
            if (node.Name == "input")
            {
                // A null default separates a missing attribute from an empty one. Both end up
                // false here.
                string attributeValue = node.GetAttributeValue("type", null);
                if (attributeValue != null)
                {
                    if (attributeValue == "button" || attributeValue == "submit" || attributeValue == "reset")
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Any a element counts, whether or not it has an href.
        /// </summary>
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

        /// <summary>
        /// Every select element counts, including ones with the multiple attribute.
        /// </summary>
        public static bool IsHtmlNodeComboBox(HtmlNode node)
        {
            if (node.Name == "select")
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Uses a plain HtmlDocument, without the settings of GetHtmlDocument. The first title
        /// element in document order wins.
        /// </summary>
        public static string GetHtmlDocumentTitle(string html)
        {
            HtmlDocument htmlDocument = new HtmlDocument();
            htmlDocument.LoadHtml(html);
            HtmlNode htmlNode = htmlDocument.DocumentNode.SelectSingleNode("//title");
            if (htmlNode != null)
            {
                // Returns null when there is no title or when reading its text throws.
                return HtmlUtilities.GetHtmlNodeInnerText(htmlNode);
            }
            return null;
        }

        /// <summary>
        /// Wraps DecodeAndTrimHtmlNodeText so callers get null instead of an exception. A null node
        /// raises a NullReferenceException that is caught here, so it also yields null. Callers
        /// test the result with IsNullOrEmpty, treating null and empty alike.
        /// </summary>
        public static string GetHtmlNodeInnerText(HtmlNode node)
        {
            try
            {
                return HtmlUtilities.DecodeAndTrimHtmlNodeText(node.InnerText);
            }
            catch (Exception)
            {
                return null;
            }
        }

        public static string DecodeAndTrimHtmlNodeText(string value)
        {
            // Comments are stripped before decoding, so text such as "&lt;!--" that only becomes a
            // comment marker after decoding is kept as text.
            value = Regex.Replace(value, "<!--((.|\\n)*?)-->", " ");
            // Entities such as &nbsp; and &amp; are decoded before trimming, so a decoded no-break
            // space at either end is trimmed too.
            value = WebUtility.HtmlDecode(value).Trim();
            // Each run of two or more whitespace characters, and each single space, becomes one
            // space. A lone tab or newline between words stays as it is. For example, "A\n\n  B"
            // becomes "A B", but "A\nB" is unchanged. In .NET, \s also matches U+00A0, so two
            // decoded no-break spaces collapse to one space.
            value = Regex.Replace(value, "\\s{2,}|\\u0020", " ").Trim();
            return value;
        }

        public static string FormatXPath(string xpath, HtmlDocument doc)
        {
            HtmlNode documentNode = doc.DocumentNode;
            if (documentNode != null)
            {
                HtmlNode node = documentNode.SelectSingleNode(xpath);
                if (node != null)
                {
                    HtmlNode ancestor = node.ParentNode;
                    // Climbs until an ancestor with an id attribute is found. If the document root
                    // is passed without one, the loop ends with null and xpath is returned
                    // unchanged.
                    while (ancestor != null && ancestor.Attributes["id"] == null)
                        ancestor = ancestor.ParentNode;
                    // Every occurrence of the ancestor's library-built absolute path is replaced.
                    // The input therefore changes only when it is written in the same absolute
                    // form that HtmlNode.XPath produces.
                    if (ancestor != null)
                        return xpath.Replace(ancestor.XPath, string.Format("//{0}[@id={1}]", ancestor.Name, GetXPathLiteral(ancestor.Attributes["id"].Value)));
                }
            }
            return xpath;
        }

        /// <summary>
        /// Reads only the inline style attribute, first on this node and then on each ancestor up
        /// to the document node. Recursion depth equals the node's nesting depth.
        /// </summary>
        public static bool IsHtmlNodeVisible(HtmlNode node)
        {
            HtmlAttribute attribute = node.Attributes["style"];
            bool isVisible = false;
            // A missing style attribute counts as visible. A hidden ancestor makes the whole chain
            // false, because each level returns its parent's result.
            if (attribute == null || HtmlUtilities.GetHtmlNodeStyleVisibility(attribute.Value))
                isVisible = true;
            if (isVisible && node.ParentNode != null)
                return HtmlUtilities.IsHtmlNodeVisible(node.ParentNode);
            return isVisible;
        }

        /// <summary>
        /// Returns false only for display "none" or visibility "hidden". Whitespace is removed by
        /// the style map, but case is kept, so "display: None" still counts as visible.
        /// </summary>
        public static bool GetHtmlNodeStyleVisibility(string style)
        {
            if (string.IsNullOrWhiteSpace(style))
                return true;
            Dictionary<string, string> mapOfHtmlNodeStyles = HtmlUtilities.GetMapOfHtmlNodeStyles(style);
            if (mapOfHtmlNodeStyles.ContainsKey("display"))
            {
                string display = mapOfHtmlNodeStyles["display"];
                if (display != null && display == "none")
                    return false;
            }
            if (mapOfHtmlNodeStyles.ContainsKey("visibility"))
            {
                string visibility = mapOfHtmlNodeStyles["visibility"];
                if (visibility != null && visibility == "hidden")
                    return false;
            }
            return true;
        }

        /// <summary>
        /// All whitespace is removed before splitting, so "display : none" gives the key "display"
        /// with the value "none". A value such as "Times New Roman" becomes "TimesNewRoman".
        /// </summary>
        public static Dictionary<string, string> GetMapOfHtmlNodeStyles(string style)
        {
            Dictionary<string, string> dictionary = new Dictionary<string, string>();
            string input = Regex.Replace(style, "\\s+", "");
            // RemoveEmptyEntries drops the empty pieces left by ";;" or a trailing ";".
            foreach (string declaration in input.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (declaration.Contains(":"))
                {
                    string[] parts = declaration.Split(':');
                    // When a property appears twice, the first declaration is kept and later ones
                    // are skipped.
                    if (!dictionary.ContainsKey(parts[0]))
                        dictionary.Add(parts[0], parts[1]);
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
            // Strips basePath from the absolute path wherever it occurs. Passing the document node
            // throws, because ParentNode is null below.
            string path = node.XPath.Replace(basePath, "");
            int position = 0;
            // Counts every child node, including text and comment nodes, so the position differs
            // from the element index in the XPath.
            foreach (HtmlNode sibling in node.ParentNode.ChildNodes)
            {
                if (sibling == node)
                {
                    // A path with no "/" left, for example when the node's path equals basePath,
                    // is returned with only the padding applied.
                    if (!path.Contains('/'))
                        break;
                    // Drops the node's own step and appends its sibling position. For "/div/p[2]"
                    // at position 4 this gives "/div" and then "/div[Node0004]".
                    path = path.Substring(0, path.LastIndexOf('/'));
                    path = path + "[Node" + position.ToString("D4") + "]";
                    break;
                }
                ++position;
            }
            // Pads every index to four digits so string ordering puts [0002] before [0010].
            return Regex.Replace(path, @"\[(\d+)\]", match => "[" + int.Parse(match.Groups[1].Value).ToString("D4") + "]");
        }

        /// <summary>
        /// Scans the node's XPath steps from the node upward and returns the digits of the nearest
        /// step that starts with tag. For /html/body/table[2]/tr[3]/td[1] and tag "tr", the result
        /// is "3". Matching is by prefix, so "t" would hit "td[1]" first. A matching step without
        /// an index gives an empty string, and no match gives null.
        /// </summary>
        public static string GetIndexOfNodeWithTag(HtmlNode node, string tag)
        {
            string[] steps = node.XPath.Split(new char[] { '/' });
            for (int index = steps.Length - 1; index >= 0; --index)
            {
                if (steps[index].StartsWith(tag))
                    return Regex.Match(steps[index], "\\d+").Value;
            }
            return null;
        }

        /// <summary>
        /// Joins the cleaned texts of all option elements under a select, including those nested in
        /// optgroup, with ";". Null texts are left out by the loop and empty ones by the filter.
        /// For example, options "Red", "" and "Blue" give "Red;Blue". A node that is not a select,
        /// or one with no options, gives null.
        /// </summary>
        public static string GetHtmlNodeSelectOptions(HtmlNode node)
        {
            if (node.Name == "select")
            {
                HtmlNodeCollection htmlNodeCollection = node.SelectNodes(".//option");
                if (htmlNodeCollection != null)
                {
                    List<string> list = new List<string>();
                    foreach (HtmlNode htmlNode in htmlNodeCollection)
                    {
                        string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(htmlNode);
                        if (htmlNodeInnerText != null)
                            list.Add(htmlNodeInnerText);
                    }
                    // Texts are already trimmed, so the final Trim(';') only removes semicolons
                    // that an option's own text has at the very start or end.
                    return string.Join(";", list.Where(s => !string.IsNullOrEmpty(s))).Trim().Trim(';');
                }
            }
            return null;
        }

        /// <summary>
        /// Tries each pattern in order against a fresh parse of html, without nested-tag fixing,
        /// and returns the first whose query finds exactly one node. Only the name, attributes and
        /// text of node are read. xpath is a scope prefix placed before "//", and an empty one
        /// makes the query document-wide. Results are the pattern itself, "ID" or "NAME" when an id
        /// or name is unique only inside the scope, "text" from the linktext fallback, or null.
        /// </summary>
        public static string GetHtmlNodeUniqueLocatorId(string html, HtmlNode node, string patterns, string xpath)
        {
            HtmlDocument htmlDocument = new HtmlDocument();
            HtmlNode.ElementsFlags.Remove("form");
            htmlDocument.LoadHtml(html);
            foreach (string pattern in patterns.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (pattern == "id" || pattern == "name")
                {
                    string attributeValue = node.GetAttributeValue(pattern, null);
                    // Ids and names made mostly of digits fail the threshold and are skipped, so
                    // the next pattern is tried.
                    if (!string.IsNullOrEmpty(attributeValue) && HtmlUtilities.GetPercentageOfDigits(attributeValue) < HtmlUtilities.thresholdOfDigits)
                    {
                        // Document-wide check against any element. When nothing matches, ?.Count
                        // is null and the comparison is false. The lowercase result leads the
                        // descriptor to emit By.Id or By.Name.
                        if (htmlDocument.DocumentNode.SelectNodes("//*[@" + pattern + "=" + GetXPathLiteral(attributeValue) + "]")?.Count == 1)
                            return pattern;
                        // Second chance inside the scope. The uppercase result tells the
                        // descriptor to emit a scoped XPath instead of By.Id or By.Name.
                        HtmlNodeCollection htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//*[@" + pattern + "=" + GetXPathLiteral(attributeValue) + "]");
                        if (htmlNodeCollection != null && htmlNodeCollection.Count == 1)
                            return pattern.ToUpper();
                    }
                }
                else if (pattern == "text")
                {
                    string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                    if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    {
                        // Text that makes the XPath expression invalid throws. The exception is
                        // swallowed and the next pattern is tried.
                        try
                        {
                            // normalize-space() of each candidate of the same tag is compared with
                            // the cleaned text.
                            HtmlNodeCollection htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[normalize-space()=" + GetXPathLiteral(htmlNodeInnerText) + "]");
                            if (htmlNodeCollection != null && htmlNodeCollection.Count == 1)
                                return pattern;
                            // The second query uses the entity-encoded text, such as "A &amp; B"
                            // for "A & B". This covers text that the XPath engine still reads with
                            // its entities.
                            htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[normalize-space()=" + GetXPathLiteral(WebUtility.HtmlEncode(htmlNodeInnerText)) + "]");
                            if (htmlNodeCollection != null)
                            {
                                if (htmlNodeCollection.Count == 1)
                                    return pattern;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (pattern == "linktext")
                {
                    // Uses the raw inner text, only decoded and trimmed, and checks it
                    // document-wide without the scope prefix.
                    string linkText = WebUtility.HtmlDecode(node.InnerText).Trim();
                    if (!string.IsNullOrEmpty(linkText))
                    {
                        try
                        {
                            if (htmlDocument.DocumentNode.SelectNodes("//" + node.Name + "[normalize-space()=" + GetXPathLiteral(linkText) + "]")?.Count == 1)
                                return pattern;
                        }
                        catch (Exception)
                        {
                        }
                    }
                    // Falls back to the scoped text queries. A match returns "text", so the
                    // descriptor builds a normalize-space XPath rather than By.LinkText.
                    string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                    if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    {
                        try
                        {
                            HtmlNodeCollection htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[normalize-space()=" + GetXPathLiteral(htmlNodeInnerText) + "]");
                            if (htmlNodeCollection != null && htmlNodeCollection.Count == 1)
                                return "text";
                            htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[normalize-space()=" + GetXPathLiteral(WebUtility.HtmlEncode(htmlNodeInnerText)) + "]");
                            if (htmlNodeCollection != null)
                            {
                                if (htmlNodeCollection.Count == 1)
                                    return "text";
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (pattern == "href")
                {
                    string attributeValue = node.GetAttributeValue(pattern, null);
                    if (!string.IsNullOrEmpty(attributeValue))
                    {
                        try
                        {
                            // Compares the href exactly as it is stored in the parsed attribute,
                            // restricted to the node's own tag within the scope.
                            HtmlNodeCollection htmlNodeCollection = htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[@" + pattern + "=" + GetXPathLiteral(attributeValue) + "]");
                            if (htmlNodeCollection != null)
                            {
                                if (htmlNodeCollection.Count == 1)
                                    return pattern;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (pattern == "dot")
                {
                    string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                    if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    {
                        try
                        {
                            // "." is the element's full string value with no whitespace
                            // normalization, so it equals the cleaned text only when the raw text
                            // has no extra or surrounding whitespace.
                            if (htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[.=" + GetXPathLiteral(htmlNodeInnerText) + "]")?.Count == 1)
                                return pattern;
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (pattern == "partialdot")
                {
                    string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                    if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    {
                        try
                        {
                            // Fails when ancestors of the same tag also contain the text. A div
                            // inside a div, both holding it, gives a count of 2, and the pattern
                            // is skipped.
                            if (htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[contains(., " + GetXPathLiteral(htmlNodeInnerText) + ")]")?.Count == 1)
                                return pattern;
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else
                {
                    // Any other pattern is treated as a comma-separated list of parts whose
                    // predicates are joined with " and ". For <input type="text" name="q">, the
                    // pattern "type,name" queries xpath//input[@type='text' and @name='q']. Parts
                    // that have no value are dropped, and a single unknown word becomes one
                    // attribute test.
                    List<string> collection = new List<string>();
                    foreach (string part in pattern.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        string attributeValueComposite = HtmlUtilities.GetHtmlNodeUniqueLocatorIdAttributeValueComposite(node, part);
                        if (!string.IsNullOrEmpty(attributeValueComposite))
                            collection.Add(attributeValueComposite);
                    }
                    if (collection.Count > 0)
                    {
                        string predicate = string.Join(" and ", collection);
                        try
                        {
                            if (htmlDocument.DocumentNode.SelectNodes(xpath + "//" + node.Name + "[" + predicate + "]")?.Count == 1)
                                return pattern;
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            // No pattern produced exactly one match.
            return null;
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
            // For It's "x", this yields concat('It', "'", 's "x"').
            return "concat('" + value.Replace("'", "', \"'\", '") + "')";
        }

        /// <summary>
        /// The text escaped for a C# string literal of the generated code.
        /// </summary>
        public static string GetCSharpString(string value)
        {
            // Backslashes are doubled first, so the backslash added before each quote is not
            // doubled again. For example, a"b\c becomes a\"b\\c.
            return value.Replace("\\", "\\\\").Replace("\"", "\\\"");
        }

        /// <summary>
        /// Gives the truncated integer share of digits, from 0 to 100. char.IsDigit also counts
        /// Unicode decimal digits. "abc12" gives 2 / 5 * 100 = 40, and "ab12" gives 50.
        /// </summary>
        public static int GetPercentageOfDigits(string value)
        {
            if (string.IsNullOrEmpty(value))
                return 0;
            int numberOfDigits = value.Count(char.IsDigit);
            if (numberOfDigits == 0)
                return 0;
            return (int) ((double) numberOfDigits / value.Length * 100.0);
        }

        /// <summary>
        /// Resolves xpath against a fresh parse made by GetHtmlDocument and returns the library's
        /// absolute path of the first match. Null or empty input gives null, and an xpath that
        /// matches nothing is returned unchanged.
        /// </summary>
        public static string GetAbsoluteXPath(string xpath, string html)
        {
            if (string.IsNullOrEmpty(xpath))
                return null;
            HtmlDocument htmlDocument = HtmlUtilities.GetHtmlDocument(html);
            if (htmlDocument.DocumentNode != null)
            {
                HtmlNode htmlNode = htmlDocument.DocumentNode.SelectSingleNode(xpath);
                if (htmlNode != null)
                    return htmlNode.XPath;
            }
            return xpath;
        }

        /// <summary>
        /// Finds the first label whose for attribute equals the node's id and returns its cleaned
        /// text. Labels that only wrap the control without a for attribute are not considered. The
        /// method returns null when the id is missing, no label is found, or the text is empty or
        /// fails the digit threshold.
        /// </summary>
        public static string GetHtmlNodeLabel(string html, HtmlNode node)
        {
            if (node != null)
            {
                string attributeValue = node.GetAttributeValue("id", null);
                if (!string.IsNullOrEmpty(attributeValue))
                {
                    HtmlDocument htmlDocument = HtmlUtilities.GetHtmlDocument(html);
                    if (htmlDocument.DocumentNode != null)
                    {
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
            return null;
        }

        /// <summary>
        /// Turns a result of GetHtmlNodeUniqueLocatorId into C# source text for a By.* locator. The
        /// pattern is compared case-sensitively, so "ID" and "id" lead to different forms.
        /// </summary>
        public static string GetHtmlNodeUniqueLocatorIdDescriptor(HtmlNode node, string pattern, string xpath)
        {
            if (string.IsNullOrEmpty(pattern))
                return null;
            // Escapes only double quotes in the scope, so it can sit inside the generated C#
            // string literal.
            if (!string.IsNullOrEmpty(xpath))
                xpath = xpath.Replace("\"", "\\\"");
            if (pattern == "id")
            {
                string attributeValue = node.GetAttributeValue(pattern, null);
                if (!string.IsNullOrEmpty(attributeValue))
                    return string.Format("By.Id(\"{0}\")", GetCSharpString(attributeValue));
            }
            else if (pattern == "name")
            {
                string attributeValue = node.GetAttributeValue(pattern, null);
                if (!string.IsNullOrEmpty(attributeValue))
                    return string.Format("By.Name(\"{0}\")", GetCSharpString(attributeValue));
            }
            else if (pattern == "ID")
            {
                string attributeValue = node.GetAttributeValue(pattern, null);
                if (!string.IsNullOrEmpty(attributeValue))
                    return string.Format("By.XPath(\"{0}//{1}[@id={2}]\")", xpath, node.Name, GetCSharpString(GetXPathLiteral(attributeValue.Trim())));
            }
            else if (pattern == "NAME")
            {
                string attributeValue = node.GetAttributeValue(pattern, null);
                if (!string.IsNullOrEmpty(attributeValue))
                    return string.Format("By.XPath(\"{0}//{1}[@name={2}]\")", xpath, node.Name, GetCSharpString(GetXPathLiteral(attributeValue.Trim())));
            }
            else if (pattern == "text")
            {
                string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    return string.Format("By.XPath(\"{0}//{1}[normalize-space()={2}]\")", xpath, node.Name, GetCSharpString(GetXPathLiteral(htmlNodeInnerText)));
            }
            else if (pattern == "dot")
            {
                string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    return string.Format("By.XPath(\"{0}//{1}[.={2}]\")", xpath, node.Name, GetCSharpString(GetXPathLiteral(htmlNodeInnerText)));
            }
            else if (pattern == "partialdot")
            {
                string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    return string.Format("By.XPath(\"{0}//{1}[contains(., {2})]\")", xpath, node.Name, GetCSharpString(GetXPathLiteral(htmlNodeInnerText)));
            }
            else if (pattern == "linktext")
            {
                string htmlNodeInnerText = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(htmlNodeInnerText))
                    return string.Format("By.LinkText(\"{0}\")", GetCSharpString(htmlNodeInnerText.Trim()));
            }
            else if (pattern == "href")
            {
                string attributeValue = node.GetAttributeValue("href", null);
                if (!string.IsNullOrEmpty(attributeValue))
                {
                    // Restores "&amp;" to "&" so the generated locator matches the href as a
                    // browser reports it.
                    string href = attributeValue.Replace("&amp;", "&");
                    // Always targets a elements, whatever node.Name is.
                    return string.Format("By.XPath(\"{0}//a[@href={1}]\")", xpath, GetCSharpString(GetXPathLiteral(href.Trim())));
                }
            }
            else
            {
                // Builds the same joined predicate as the composite branch of
                // GetHtmlNodeUniqueLocatorId, then escapes it for C#.
                List<string> collection = new List<string>();
                foreach (string part in pattern.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    string attributeValueComposite = HtmlUtilities.GetHtmlNodeUniqueLocatorIdAttributeValueComposite(node, part);
                    if (!string.IsNullOrEmpty(attributeValueComposite))
                        collection.Add(attributeValueComposite);
                }
                if (collection.Count > 0)
                {
                    string predicate = string.Join(" and ", collection);
                    return string.Format("By.XPath(\"{0}//{1}[{2}]\")", xpath, node.Name, GetCSharpString(predicate));
                }
            }
            // Reached when the needed attribute or text is missing, or when nothing built a
            // locator.
            return null;
        }

        /// <summary>
        /// Lowercases the pattern, so "ID" reads the id attribute, and joins each part's value with
        /// spaces. Text-type parts give the cleaned text, and other parts give the attribute value.
        /// For &lt;input type="text" name="q"&gt;, "type,name" gives "text q". Null comes back when
        /// no part has a value.
        /// </summary>
        public static string GetHtmlNodeUniqueLocatorIdValues(HtmlNode node, string pattern)
        {
            if (string.IsNullOrEmpty(pattern))
                return null;
            string lower = pattern.ToLower();
            List<string> list = new List<string>();
            foreach (string part in lower.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string text;
                if (part == "text" || part == "linktext" || part == "dot" || part == "partialdot")
                {
                    text = HtmlUtilities.GetHtmlNodeInnerText(node);
                }
                else
                {
                    text = node.GetAttributeValue(part, null);
                }
                if (!string.IsNullOrEmpty(text))
                    list.Add(text);
            }
            if (list.Count > 0)
                return string.Join(" ", list);
            return null;
        }

        /// <summary>
        /// Gives one XPath predicate for a single composite part, or null when the node has no text
        /// or attribute for it. Callers drop the null. "text" tests text()=, which in XPath 1.0
        /// holds when any direct text child equals the cleaned text. Any other part becomes an
        /// attribute equality test.
        /// </summary>
        private static string GetHtmlNodeUniqueLocatorIdAttributeValueComposite(HtmlNode node, string pattern)
        {
            string value = null;
            string predicate = null;
            if (pattern == "text")
            {
                value = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(value))
                    predicate = "text()=" + GetXPathLiteral(value);
            }
            else if (pattern == "dot")
            {
                value = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(value))
                    predicate = ".=" + GetXPathLiteral(value);
            }
            else if (pattern == "partialdot")
            {
                value = HtmlUtilities.GetHtmlNodeInnerText(node);
                if (!string.IsNullOrEmpty(value))
                    predicate = "contains(., " + GetXPathLiteral(value) + ")";
            }
            else
            {
                value = node.GetAttributeValue(pattern, null);
                if (!string.IsNullOrEmpty(value))
                    predicate = "@" + pattern + "=" + GetXPathLiteral(value);
            }
            return predicate;
        }
    }
}
