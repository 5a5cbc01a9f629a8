using System.Collections.Generic;
using System.IO;
using Renroria.Web.HtmlUtilities;
using Renroria.Xml.NunitParser;

namespace Renroria.Web.TestReport.Generator {
	/// <summary>
	/// This class provides methods to create HTML (HyperText Markup Language) reports
	/// that summarize and drill down results of executed test cases.
	/// </summary>
	public static class TestReportTestCaseGenerator {

		// This field holds the folder name for test case report files
		public static string TestCaseFolder = "TestCases";

		/// <summary>
		/// This method creates an HTML (HyperText Markup Language) report for each test suite in an NUnit test project.
		/// Each HTML-document is saved as a file with the test suite name. Test suite identifiers such as a filename
		/// thus are unique and must not be dublicated.
		/// </summary>
		/// <param name="project">of test results to report</param>
		/// <param name="directory">directory where to save result files</param>
		public static void CreateTestCasesAsHtmlDocuments(TestProject project, string application, string directory) {

			// Create a nested directory that stores test case reports
			directory = Path.Combine(directory, TestCaseFolder);
			// From here on, directory is the TestCases subfolder, and each suite page is saved
			// there as suite.Name + ".html". The links built in TestReportTestPlanGenerator and
			// TestReportTestSuiteGenerator point at TestCaseFolder + "\\" and rely on this
			// location.
			if(!Directory.Exists(directory)) Directory.CreateDirectory(directory);

			// Loop over each test suite in the test project, add code lines to a list and write it to a file
			foreach(TestSuite suite in project.ListOfTestSuites) {

				// Create list of lines with HTML code
				List<string> code = CreateTestCaseCodeLines(application, suite);

				// Save the document to a file into the directory
				TestReportHtmlGenerator.SaveListOfLinesAsHtmlDocument(directory, suite.Name + ".html", code);
			}
		}

		/// <summary>
		/// This method creates a list of strings that compose the HTML (HyperText Markup Language) document with
		/// detailed results of executed test cases within the test suite in the file <code>suite.html</code>.
		/// </summary>
		/// <param name="application">a cool name of the tested application</param>
		/// <param name="suite">to report code for</param>
		/// <returns>a generic list of strings that compose the HTML code</returns>
		internal static List<string> CreateTestCaseCodeLines(string application, TestSuite suite) {

			// Create a list of lines
			List<string> report = new List<string>();

			// Create the HTML header
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlHeader(application, suite.Name));

			// Create report on setup action of a test suite
			report.AddRange(TestReportHtmlGenerator.CreateTestCaseSetupAsHtmlCode(application, suite));

			// Create report of all test cases within the test viite
			report.AddRange(TestReportHtmlGenerator.CreateTestCaseTestsAsHtmlCode(suite));

			// Create a list of HTML links for the HTML footer
			var homeLink = new List<string>();
			// Suite pages sit one folder below Index.html, so the home link climbs one level with
			// "..\\".
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink("..\\" + TestReportTestPlanGenerator.HomePage, "[Home]"));
			// The Back link climbs out of TestCases into the sibling TestSuites folder and targets
			// suite.Category + ".html". It resolves only if that category is among those returned
			// by CreateListOfCategories, because only those categories get a page written, under
			// the name the page was saved with.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink("..\\" + TestReportTestSuiteGenerator.TestSuiteFolder + "\\" + TestReportHtmlGenerator.RemoveInvalidFileNameCharacters(suite.Category) + ".html", "[Back]"));

			// Add lines for html links
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlLinks(homeLink));

			// Create the HTML footer
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlFooter());

			// Return the list of formatted code lines
			return report;
		}
	}
}
