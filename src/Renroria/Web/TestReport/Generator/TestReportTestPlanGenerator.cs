using System.Collections.Generic;
using Renroria.Web.HtmlUtilities;
using Renroria.Xml.NunitParser;

namespace Renroria.Web.TestReport.Generator {
	/// <summary>
	/// This class provides methods to create an HTML (HyperText Markup Language) report that summarizes
	/// all test results of executed test suites and test cases in a test project in each case.
	/// </summary>
	public static class TestReportTestPlanGenerator {

		// This field holds the file name of the HTML document
		public static string HomePage = "Index.html";

		/// <summary>
		/// This method creates an HTML (HyperText Markup Language) report that summarizes
		/// all test results of executed test suites and test cases in an NUnit project in each case.
		/// The HTML-document is saved as a file with the name "Index.html".
		/// </summary>
		/// <param name="project">of test results to report</param>
		/// <param name="directory">directory where to save result files</param>
		public static void CreateTestPlanAsHtmlDocument(TestProject project, string application, string directory) {

			// Create list of lines with HTML code
			List<string> code = CreateTestPlanCodeLines(directory, application, project);

			// Save the document to a file into the given directory
			TestReportHtmlGenerator.SaveListOfLinesAsHtmlDocument(directory, HomePage, code);
		}

		/// <summary>
		/// This method generates a list of code lines that compose the HTML document which
		/// summarizes all test results of executed test suites and test cases in an NUnit project.
		/// </summary>
		/// <param name="directory">directory where to save result files</param>
		/// <param name="application">a cool name of the tested application</param>
		/// <param name="project">to report code for</param>
		internal static List<string> CreateTestPlanCodeLines(string directory, string application, TestProject project) {

			// Create a list of lines
			List<string> report = new List<string>();

			// Create the HTML header
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlHeader(application, "Summary"));

			// Create report on a test project
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfProjectPropertiesAsHtmlCode(project));

			// Create report on the NUnit test plan 
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfTestPlanStatisticsAsHtmlCode(project));

			// Create report of test suites
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfTestSuitesAsHtmlCode(project, TestReportTestSuiteGenerator.TestSuiteFolder + "\\", "Overview", null, null));

			// Create report of failed test cases
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfTestCasesAsHtmlCode(project, TestReportTestCaseGenerator.TestCaseFolder + "\\", NUnitResults.Failed.ToString(), null, NUnitResults.Failed.ToString()));

			// Create report of inconclusive test cases
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfTestCasesAsHtmlCode(project, TestReportTestCaseGenerator.TestCaseFolder + "\\", NUnitResults.Inconclusive.ToString(), null, NUnitResults.Inconclusive.ToString()));

			// Create report of skipped test cases
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfTestCasesAsHtmlCode(project, TestReportTestCaseGenerator.TestCaseFolder + "\\", NUnitResults.Skipped.ToString(), null, NUnitResults.Skipped.ToString()));

			// Create a list of HTML links for the HTML footer
			var homeLink = new List<string>();
			// Index.html is written straight into the given directory, so this link and the three
			// below need no folder prefix. The target name must stay equal to HomePage, which is
			// also the name used when saving this document.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink(HomePage, "[Home]"));
			// Concatenating the enum with a string uses its member name, so this yields
			// "Failed.html". That matches the file that
			// CreateFailedTestCaseMessagesAsHtmlDocuments saves as status + ".html" with status =
			// NUnitResults.Failed.ToString(). Renaming the enum member renames both the link and
			// the file together.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink(NUnitResults.Failed + ".html", "[" + NUnitResults.Failed + "]"));
			// The same naming rule gives "Inconclusive.html", the file written by the inconclusive
			// message generator into the same top-level directory.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink(NUnitResults.Inconclusive + ".html", "[" + NUnitResults.Inconclusive + "]"));
			// The same naming rule gives "Skipped.html". All three message pages sit next to
			// Index.html, so the links stay relative with no folder part.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink(NUnitResults.Skipped + ".html" , "[" + NUnitResults.Skipped + "]"));

			// Add lines for html links
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlLinks(homeLink));

			// Create the HTML footer
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlFooter());

			// Return the list of formatted code lines
			return report;
		}
	}
}
