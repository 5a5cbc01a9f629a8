/*
 * Builds HTML pages as lists of text lines, one string per line. The two public builders fill a
 * list of body lines and hand it to GenerateHtmlDocument. That method wraps the lines in a
 * doctype, a head holding the shared stylesheet lines, and a body with a Content div. The header
 * and footer blocks are added only when a non-empty title is given. The repository report fills
 * its body from counts and sitemap lines taken from the same repository object.
 */
using System.Collections.Generic;

using Renroria.Web.ObjectRepository;

namespace FenleLia
{
	public static class HtmlReportGenerator
	{
		public static List<string> GenerateListOfLinesGreetings()
		{
			var listOfLines = new List<string>();

			listOfLines.Add(string.Format("<h1>Welcome</h1>"));
			listOfLines.Add(string.Format("<h2>FenleLia</h2>"));
			listOfLines.Add(string.Format("The FenleLia is a software tool designed to create and maintain "));
			listOfLines.Add(string.Format("a Selenium based Test Automation Framework - fast and easily. "));
			listOfLines.Add(string.Format("Create a tailored Test Automation Framework "));
			listOfLines.Add(string.Format("provided as a Visual Studio Solution in C# for your Web application - "));
			listOfLines.Add(string.Format("Start your journey today..."));

			// Passing null as the title makes GenerateHtmlDocument leave out both header and
			// footer, so the greeting page is just the styled content block.
			return HtmlReportGenerator.GenerateHtmlDocument(null, listOfLines);
		}

		public static List<string> GenerateListOfLinesRepositoryReport(GenericObjectRepository objectRepository, string name)
		{
			var listOfLines = new List<string>();

			// The body holds an Overview heading, then a list of four counts from the repository,
			// then a Sitemap heading followed by the lines generated from the same repository.
			listOfLines.Add(string.Format("<h1>{0}</h1>", "Overview"));

			listOfLines.Add(string.Format("<h2>{0}</h2>", "Statistics"));
			listOfLines.Add(string.Format("<ul class='List'>"));
			listOfLines.Add(string.Format("<li><b>Number of Menus:</b> {0}</li>", objectRepository.GetNumberOfMenus()));
			listOfLines.Add(string.Format("<li><b>Number of Components:</b> {0}</li>", objectRepository.GetNumberOfComponents()));
			listOfLines.Add(string.Format("<li><b>Number of Pages:</b> {0}</li>", objectRepository.GetNumberOfPages()));
			listOfLines.Add(string.Format("<li><b>Number of Controls:</b> {0}</li>", objectRepository.GetNumberOfControls()));
			listOfLines.Add(string.Format("</ul>"));

			listOfLines.Add(string.Format("<h2>{0}</h2>", "Sitemap"));
			listOfLines.AddRange(Renroria.Web.ObjectRepositoryReport.GenericObjectRepositoryReportSiteMap.GenerateSiteMapCodeLines(objectRepository));

			// For name "Shop" the title is "Shop Repository Report". A null name still gives "
			// Repository Report", which is non-empty, so this page always gets a header and
			// footer.
			return HtmlReportGenerator.GenerateHtmlDocument(name + " Repository Report", listOfLines);
		}

		public static List<string> GenerateHtmlDocument(string title, List<string> listOfBodyLines)
		{
			var listOfLines = new List<string>();

			listOfLines.Add(string.Format("<!DOCTYPE html>"));
			listOfLines.Add(string.Format("<html>"));
			listOfLines.Add(string.Format("<head>"));
			listOfLines.AddRange(Renroria.Web.HtmlUtilities.GenericHtmlUtilities.CreateStyleSheetCodeLines());
			listOfLines.Add(string.Format("</head>"));
			listOfLines.Add(string.Format("<body>"));

			// The same null-or-empty test guards both the header and the footer, so a page has
			// both or neither, and an empty string behaves like null.
			if (!string.IsNullOrEmpty(title))
			{
				listOfLines.AddRange(HtmlReportGenerator.GetHeaderListOfLines(title));
			}

			listOfLines.Add(string.Format("<div class='Content'>"));
				
			// Body lines are copied in as given, after the opening Content div and before the
			// trailing break.
			listOfLines.AddRange(listOfBodyLines);

			listOfLines.Add(string.Format("<br>"));

			listOfLines.Add(string.Format("</div>"));

			if (!string.IsNullOrEmpty(title))
			{
				listOfLines.AddRange(HtmlReportGenerator.GetFooterListOfLines());
			}

			listOfLines.Add(string.Format("</body>"));
			listOfLines.Add(string.Format("</html>"));

			return listOfLines;
		}
		private static List<string> GetHeaderListOfLines(string title)
		{
			var listOfLines = new List<string>();

			listOfLines.Add(string.Format("<header>"));
			listOfLines.Add(string.Format("<div class='Header'>"));
			// The title is wrapped in bold inside the Header div, which the stylesheet lines from
			// the head can target by class.
			listOfLines.Add(string.Format("<b>{0}</b>", title));
			listOfLines.Add(string.Format("</div>"));
			listOfLines.Add(string.Format("</header>"));

			return listOfLines;
		}

		private static List<string> GetFooterListOfLines()
		{
			var listOfLines = new List<string>()
			{
				"<footer>",
				"<div class='Footer'>",
				"Powered by Renroria ApS",
				"</div>",
				"</footer>"
			};

			return listOfLines;
		}

	}
}
