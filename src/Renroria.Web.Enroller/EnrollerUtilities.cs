/*
 * Static helpers that turn free text into identifier-style names, pick apart locator strings of
 * the form By.Kind("xpath") with regular expressions, filter and resolve crawled URLs against an
 * application base, and test semicolon-separated XPath lists against HtmlAgilityPack nodes.
 * PascalCasing chains the text helpers in a fixed order: strip symbols, capitalize words, drop
 * leading non-letters, transliterate Scandinavian letters, then remove spaces. The class holds no
 * state, so methods can be called in any order.
 */
using System.Text.RegularExpressions;
using System.IO;
using HtmlAgilityPack;
using System.Collections.Generic;
using System;
using System.Linq;
using System.Linq.Expressions;

namespace Renroria.Web.Enroller
{
    public static class EnrollerUtilities
    {
        #region CSharp Utilities
        /// <summary>
        /// Both patterns must match: the first character is a Unicode letter, and every character
        /// is a word character (letters, digits, underscore). For example, "Page1" passes, while
        /// "1Page" and "My-Page" fail.
        /// </summary>
        public static bool IsValidCSharpClass(string className)
        {
            // Check if the first character is a unicode letter and the class name a valid
            // identifier
            return Regex.IsMatch(className, @"^[\p{Lu}\p{Ll}\p{Lt}\p{Lm}\p{Lo}]")
                && Regex.IsMatch(className, @"^[^\W]+$");
        }
        #endregion

        #region Case Sensitive Utilities

        public static string Capitalize(string value)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return "";
            }

            // Uppercases the first word character of the string and any word character right after
            // whitespace; other letters keep their case. For example, "hello world" becomes "Hello
            // World".
            return Regex.Replace(value, @"(^\w)|(\s\w)", m => m.Value.ToUpper());
        }

        /// <summary>
        /// Unlike Capitalize, which returns an empty string, this returns null for blank input. For
        /// example, "my page-2" becomes "my page 2", then "My Page 2", then "MyPage2".
        /// </summary>
        public static string PascalCasing(string value, bool isPage = true)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return null;
            }

            // Remove special characters, double spaces, and capitalize
            value = EnrollerUtilities.RemoveSpecialCharacters(value);
            value = Capitalize(value);

            // If it is a page, first characters need to be letters
            if (isPage)
            {
                // Removes characters one at a time until a letter leads. If no letter is left the
                // string ends up empty; the pattern cannot match an empty string, so the loop
                // stops.
                while (Regex.IsMatch(value, @"^[^\p{Lu}\p{Ll}\p{Lt}\p{Lm}\p{Lo}]"))
                {
                    value = value.Remove(0, 1);
                }
            }

            // Runs after the letter check, because æ, ø and å already count as letters there.
            value = ReplaceSpecialNationalLetters(value);
            return Regex.Replace(value, @"\s+", "");
        }

        public static string ReplaceSpecialNationalLetters(string value)
        {
            // Scandinavian letters
            value = value.Replace("æ", "ae");
            // Lowercase and uppercase forms are replaced separately, so "Æble" becomes "Aeble" and
            // "blå" becomes "blaa".
            value = value.Replace("ø", "oe");
            value = value.Replace("å", "aa");
            value = value.Replace("Æ", "Ae");
            value = value.Replace("Ø", "Oe");
            value = value.Replace("Å", "Aa");

            return value;
        }



        public static string RemoveSpecialCharacters(string value)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return "";
            }

            // Turns every non-word character except apostrophes, and also underscores, into a
            // space. Apostrophes are deleted next instead, so "don't" becomes "dont" rather than
            // "don t".
            value = Regex.Replace(value, @"[^\w\'æøåÆØÅ]|[_]", " ");
            value = Regex.Replace(value, @"[\']", "");
            // For example, "Hi,_world's page!" becomes "Hi  world's page ", then "Hi  worlds page
            // ", and after collapsing and trimming, "Hi worlds page".
            return Regex.Replace(value, @"\s{2,}", " ").Trim();
        }

        public static string RemoveFileNameExtension(string fileName)
        {
            if (fileName.Contains('.'))
            {
                // Cuts at the last dot, so "a.b.txt" becomes "a.b" and ".gitignore" becomes an
                // empty string.
                return fileName.Substring(0, fileName.LastIndexOf('.'));
            }

            return fileName;
        }
        #endregion

        #region Web Locator

        public static string GetApplicationUrl(string url)
        {
            try
            {
                var uri = new Uri(url);
                if (uri.IsFile)
                {
                    return url; 
                }
                else
                {
                    return uri.GetLeftPart(UriPartial.Authority);
                }
            }
            catch
            { 
            }
            // Input that Uri cannot parse falls through the empty catch and comes back unchanged,
            // just like file URIs.
            return url; 
        }

        #region Locator Utilities

        public static string GetControlLocatorType(string locator)
        {
            if (!string.IsNullOrEmpty(locator))
            {
                // Takes the text between "By." and an opening parenthesis; "By.Id(\"x\")" gives
                // "Id". With no match, Value is an empty string rather than null.
                return Regex.Match(locator, @"(?<=By\.)(.*)(?=\()").Value;
            }
            return null;
        }

        public static string GetControlLocatorXPath(string locator)
        {
            if (!string.IsNullOrEmpty(locator))
            {
                // The greedy group spans from the first double quote to the last, so single quotes
                // inside the XPath stay in the result.
                return Regex.Match(locator, @"(?<=\"")(.*)(?=\"")").Value;
            }
            return null;
        }

        public static string GetControlLocatorValue(string locator)
        {
            if (!string.IsNullOrEmpty(locator))
            {
                return Regex.Match(locator, @"(?<=\')(.*)(?=\')").Value;
            }
            return null;
        }

        public static string GetControlLocatorAttribute(string locator)
        {
            if (!string.IsNullOrEmpty(locator))
            {
                // (?<=\[@?)(\w+\(?\)?|\.)(?=\=)|(?<=\[\w+\(@?)(\w+\(?\)?|\.)(?=\,)
                return Regex.Match(
                    locator,
                    @"(?<=\[\@?)(\w+\(?\)?|\.)(?=\=)|
                                              (?<=\[\w+\(\@?)(\w+\(?\)?|\.)(?=\,)",
                    RegexOptions.IgnorePatternWhitespace).Value;
            }
            return null;
        }

        public static string GetControlLocatorFunction(string locator)
        {
            
            if (!string.IsNullOrEmpty(locator))
            {
                // (?<=\[\w*)(.+)(?=\(\@?\w+)
                return Regex.Match(locator, @"(?<=\[\w*)(.+)(?=\(\@?\w+)").Value;
            }
            return null;
        }

        public static string GetControlLocatorTag(string locator)
        {
            if (!string.IsNullOrEmpty(locator))
            {
                // RightToLeft returns the match nearest the end. In "//div[@a='1']/span[@id='x']",
                // both div and span are followed by "[", and "span" is returned.
                return Regex.Match(locator, @"(?<=\.?\/{1,2})(?<!\[\w+\:\:.*)(\w+|\*)(?=\[)", RegexOptions.RightToLeft).Value;
            }
            return null;
        }

        public static string GetControlLocatorPredicate(string locator)
        {
            if (!string.IsNullOrEmpty(locator))
            {
                // Requires the locator to end with ]") and returns the bracket content of the last
                // step; "By.XPath(\"//input[@name='q']\")" gives "@name='q'".
                return Regex.Match(locator, @"(?<=\/{1,2}(?:\w+|\*)\[)(.+)(?=\]\""\)$)", RegexOptions.RightToLeft).Value;
            }
            return null;
        }
        #endregion

        public static bool IsUrlValidApplicationURL(string applicationUrl, string url)
        {
            // Check if url is present
            if (string.IsNullOrEmpty(url))
            {
                return false;
            }

            // Bypass empty application url
            if (string.IsNullOrEmpty(applicationUrl))
            {
                return true;
            }

            // Bypass javascript call
            if (url.ToLower().StartsWith("javascript"))
            {
                return true;
            }

            // We ignore pdf files
            if (url.ToLower().Contains(".pdf"))
            {
                return false;
            }

            // Check if the url is a mail protocol
            if (url.ToLower().StartsWith("mailto"))
            {
                return false;
            }

            // Check that the end point is within the specified application: its host and port,
            // not a host whose name merely begins the same
            if ((url.ToLower() + "/").StartsWith(applicationUrl.ToLower().TrimEnd('/') + "/"))
            {
                return true;
            }

            return false;
        }

        public static string GetAbsoluteUrl(string applicationUrl, string url)
        {
            try
            {
                if (url.ToLower().StartsWith("www."))
                {
                    return url;
                }

                var uri = new Uri(url, UriKind.RelativeOrAbsolute);
                if (!uri.IsAbsoluteUri)
                {
                    var appUri = new Uri(applicationUrl);
                    uri = new Uri(new Uri(appUri.GetLeftPart(UriPartial.Path)), uri);
                }
                return uri.ToString();
            }
            catch
            {
            }
            // Any exception, including from a null url or an unparseable applicationUrl, returns
            // url unchanged.
            return url;
        }

        public static string GetIdentifierLocatorValue(string context, HtmlNode node)
        {
            // Check the context if any item matches XPath type
            if (node != null && context != null)
            {
                foreach (var item in context.Split(new[]{';'}, StringSplitOptions.RemoveEmptyEntries))
                {
                    // Only entries starting with "/", "//", "./" or ".//" are tried as XPath;
                    // other entries are skipped. The first entry that selects a node wins.
                    if (Regex.Match(item.Trim(), @"^(\.?/{1,2})").Success)
                    {
                        var selectNode = node.SelectSingleNode(item.Trim());
                        if (selectNode != null)
                        {
                            return Renroria.Web.HtmlUtilityPack.HtmlUtilities.DecodeAndTrimHtmlNodeText(selectNode.InnerText);
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Uses the same entry selection as GetIdentifierLocatorValue, so for the same inputs it
        /// returns the expression whose text that method reads.
        /// </summary>
        public static string GetMatchingIdentifierLocator(string context, HtmlNode node)
        {
            // Check the context if any item matches XPath type
            if (node != null && context != null)
            {
                foreach (var item in context.Split(new[]{';'}, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (Regex.Match(item.Trim(), @"^(\.?/{1,2})").Success)
                    {
                        if (node.SelectSingleNode(item.Trim()) != null)
                        {
                            return item.Trim();
                        }
                    }
                }
            }
            return null;
        }

        public static string ConvertXPathByLocator(string xPath)
        {
            // Nothing to convert
            if (string.IsNullOrEmpty(xPath))
            {
                return xPath;
            }

            // We don't do search optimization for combined XPaths
            if (xPath.Contains(" and ") || xPath.Contains(" or "))
            {
                return xPath;
            }

            // Only perform optimization on simple searches
            if (xPath.StartsWith("By.XPath(\"") && xPath.EndsWith("\")"))
            {
                var remainder = xPath.Replace("By.XPath(\"", "").Replace("\")", "");
                if (remainder.StartsWith("//a[normalize-space()='") && remainder.EndsWith("']"))
                {
                    var cleaned = remainder.Replace("//a[normalize-space()='", "").Replace("']", "");
                    return string.Format("By.LinkText(\"{0}\")", cleaned);
                }
                else if (remainder.StartsWith("//*[@id='") && remainder.EndsWith("']"))
                {
                    var cleaned = remainder.Replace("//*[@id='", "").Replace("']", "");
                    return string.Format("By.Id(\"{0}\")", cleaned);
                }
                else if (remainder.StartsWith("//*[@name='") && remainder.EndsWith("']"))
                {
                    var cleaned = remainder.Replace("//*[@name='", "").Replace("']", "");
                    return string.Format("By.Name(\"{0}\")", cleaned);
                }
				else if (remainder.StartsWith("//*[@class='") && remainder.EndsWith("']"))
                {
                    var cleaned = remainder.Replace("//*[@class='", "").Replace("']", "");
                    return string.Format("By.ClassName(\"{0}\")", cleaned);
                }
            }

            // Any other XPath shape is returned unchanged.
            return xPath;
        }
        #endregion
    }
}
