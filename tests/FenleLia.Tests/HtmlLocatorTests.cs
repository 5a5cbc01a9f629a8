/*
 * Checks how unique locators are chosen and written for HTML nodes. The fixed page has two links
 * sharing one href, a link whose text holds both quote kinds, and twelve sibling i elements.
 */
using System.Linq;
using HtmlAgilityPack;
using Renroria.Web.Enroller;
using Renroria.Web.HtmlUtilityPack;
using Renroria.Web.ObjectRepository;
using Xunit;

namespace FenleLia.Tests
{
    public class HtmlLocatorTests
    {
        private const string Html = "<html><body><nav><a href='a.html'>Home</a><a href='a.html'>Start</a>" +
            "<a href='b.html'>Say \"it's\" now</a></nav><p><i>1</i><i>2</i><i>3</i><i>4</i><i>5</i><i>6</i><i>7</i><i>8</i><i>9</i><i>10</i><i>11</i><i>12</i></p></body></html>";

        private static HtmlNode Find(HtmlDocument document, string xpath)
        {
            return document.DocumentNode.SelectSingleNode(xpath);
        }

        [Fact]
        public void QuotesInTextGiveALocatorThatFindsTheElement()
        {
            HtmlDocument document = HtmlUtilities.GetHtmlDocument(Html);
            HtmlNode link = Find(document, "//a[@href='b.html']");

            // With the pattern list id;text the link has no id, so text is the part chosen, as
            // asserted below.
            string pattern = HtmlUtilities.GetHtmlNodeUniqueLocatorId(Html, link, "id;text", "//body");
            string locator = HtmlUtilities.GetHtmlNodeUniqueLocatorIdDescriptor(link, pattern, "//body");

            Assert.Equal("text", pattern);
            Assert.StartsWith("By.XPath(\"", locator);
            // Strips the 10 characters of By.XPath(" and the closing ") and undoes the C# escapes.
            // What remains is the raw XPath, which must select this link and nothing else.
            string xpath = locator.Substring(10, locator.Length - 12).Replace("\\\"", "\"").Replace("\\\\", "\\");
            Assert.Same(link, document.DocumentNode.SelectNodes(xpath).Single());
        }

        [Fact]
        public void AnHrefSharedByTwoLinksIsNoUniqueLocator()
        {
            HtmlDocument document = HtmlUtilities.GetHtmlDocument(Html);

            // Home and Start both use a.html, so href alone matches two links and no locator is
            // returned.
            Assert.Null(HtmlUtilities.GetHtmlNodeUniqueLocatorId(Html, Find(document, "//a[text()='Home']"), "href", "//body"));
        }

        [Fact]
        public void LinkTextNamesALinkAndLocatorsKeepEachStep()
        {
            const string page = "<html><body><div class=\"main\"><h1>Orders</h1></div><a href='a.html'>Open orders</a></body></html>";
            HtmlDocument document = HtmlUtilities.GetHtmlDocument(page);
            var enroller = new GenericEnroller(new GenericObjectRepository(), new EnrollerConfiguration { IdentifierLocator = "//div[@class=\"main\"]/h1" });

            string identifier = enroller.GetPageIdentifierLocator("http://127.0.0.1/", page, document.DocumentNode);

            Assert.Equal("Open orders", HtmlUtilities.GetHtmlNodeUniqueLocatorIdValues(Find(document, "//a"), "linktext"));
            // The configured identifier XPath gets a normalize-space() predicate with the heading
            // text, and its inner double quotes are escaped inside the C# literal.
            Assert.Equal("By.XPath(\"//div[@class=\\\"main\\\"]/h1[normalize-space()='Orders']\")", identifier);
            Assert.Equal("@id='x'", EnrollerUtilities.GetControlLocatorPredicate("By.XPath(\"//div[@id='x']\")"));
        }

        [Fact]
        public void SortIdsKeepTheDocumentOrderBeyondNineSiblings()
        {
            HtmlDocument document = HtmlUtilities.GetHtmlDocument(Html);
            var sortIds = document.DocumentNode.SelectNodes("//p/i").Select(node => HtmlUtilities.GetHtmlNodeSortedXPath(node, "/html/body")).ToList();

            // The ordinal order of the twelve sort ids must equal document order. A bare 10 would
            // sort before 2 ordinally, so ids past the ninth sibling must still keep their
            // position.
            Assert.Equal(sortIds.OrderBy(id => id, System.StringComparer.Ordinal), sortIds);
        }
    }
}
