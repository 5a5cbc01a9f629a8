using System.Collections.Generic;
using System.IO;
using Renroria.Web.HtmlUtilities;
using Renroria.Xml.NunitParser;

namespace Renroria.Web.TestReport.Generator {
	/// <summary>
	/// This class provides methods to create HTML (HyperText Markup Language) reports
	/// that summarize and drill down results of executed test suites.
	/// </summary>
	public static class TestReportTestSuiteGenerator {

		// This field holds the folder name for test suite report files
		public static string TestSuiteFolder = "TestSuites";

		/// <summary>
		/// This method creates an HTML (HyperText Markup Language) report for each test suite category
		/// in an NUnit test project. Each HTML-document is saved as a file with the category name.
		/// Test suite identifiers such as a filename thus are unique and must not be dublicated.
		/// </summary>
		/// <param name="project">of test results to report</param>
		/// <param name="directory">directory where to save result files</param>
		public static void CreateTestSuitesAsHtmlDocuments(TestProject project, string application, string directory) {

			// Create a nested directory that stores test suite reports
			directory = Path.Combine(directory, TestSuiteFolder);
			// From here on, directory points at the TestSuites subfolder, so every category page
			// is saved there and not in the top-level directory. Pages in this folder must
			// therefore reach the home page and the test case pages through "..\\". Each file name
			// is the category text plus ".html". The Back links on the test case pages rebuild
			// that same name from suite.Category, so the two must stay in step. The Exists check
			// only skips the create call when the folder is already there from an earlier run.
			if(!Directory.Exists(directory)) Directory.CreateDirectory(directory);

			// Loop over each test suite category, add code lines to a list and write it to a file
			foreach(string category in project.CreateListOfCategories()) {

				// Create list of lines with HTML code
				List<string> code = CreateTestSuiteCodeLines(project, application, category);

				// Save the document to a file into the directory
				TestReportHtmlGenerator.SaveListOfLinesAsHtmlDocument(directory, category + ".html", code);
			}
		}

		/// <summary>
		/// This method creates an HTML (HyperText Markup Language) report for each test case message that is
		/// defined by the <see cref="NUnitResults"/> enumeration. Each HTML-document is saved as a file with
		/// the name of the test result.
		/// </summary>
		/// <param name="project">of test results to report</param>
		/// <param name="directory">directory where to save result files</param>
		/// <param name="status">of the test case</param>
		public static void CreateTestCaseMessagesAsHtmlDocuments(TestProject project, string application, string directory, string status) {

			// Create a list of lines
			List<string> report = new List<string>();

			// Create the HTML header
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlHeader(application, status));

			// Create report on a test case statistics
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfTestCaseStatisticsAsHtmlCode(project));

			// Create report of test cases
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfTestCaseMessagesAsHtmlCode(project, TestReportTestCaseGenerator.TestCaseFolder + "\\", "Overview", null, status));

			// Create a list of HTML links for the HTML footer
			var homeLink = new List<string>();
			// The message pages are saved in the directory passed in, next to Index.html, not in a
			// subfolder. That is why the home link has no "..\\" prefix, while the test case links
			// above use TestCaseFolder + "\\" directly. Calling this with a subfolder path would
			// break every relative link on the page.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink(TestReportTestPlanGenerator.HomePage, "[Home]"));
			// NUnitResults.Failed + ".html" gives "Failed.html", the same name the Failed call of
			// this method saves as status + ".html". Each message page therefore links to itself
			// as well as to its two siblings.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink(NUnitResults.Failed + ".html", "[" + NUnitResults.Failed + "]"));
			// Gives "Inconclusive.html". It resolves only because all three message pages share
			// one directory.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink(NUnitResults.Inconclusive + ".html", "[" + NUnitResults.Inconclusive + "]"));
			// Gives "Skipped.html". The footer is the same whatever the status, so the three pages
			// share one set of links.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink(NUnitResults.Skipped + ".html", "[" + NUnitResults.Skipped + "]"));

			// Add lines for html links
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlLinks(homeLink));

			// Create the HTML footer
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlFooter());

			// Save the document to a file into the given directory
			TestReportHtmlGenerator.SaveListOfLinesAsHtmlDocument(directory, status + ".html", report);
		}

		/// <summary>
		/// This method creates HTML (HyperText Markup Language) document with a message of each failed test case.
		/// It saves a file with the name "Failed.html" into the given directory.
		/// </summary>
		/// <param name="project">of test results to report</param>
		/// <param name="directory">directory where to save result files</param>
		public static void CreateFailedTestCaseMessagesAsHtmlDocuments(TestProject project, string application, string directory) {

			// Call the parameterized public method
			CreateTestCaseMessagesAsHtmlDocuments(project, application, directory, NUnitResults.Failed.ToString());
		}

		/// <summary>
		/// This method creates HTML (HyperText Markup Language) document with a message of each inconclusive test case.
		/// It saves a file with the name "Inconclusive.html" into the given directory.
		/// </summary>
		/// <param name="project">of test results to report</param>
		/// <param name="directory">directory where to save result files</param>
		public static void CreateInconclusiveTestCaseMessagesAsHtmlDocuments(TestProject project, string application, string directory) {

			// Call the parameterized public method
			CreateTestCaseMessagesAsHtmlDocuments(project, application, directory, NUnitResults.Inconclusive.ToString());
		}

		/// <summary>
		/// This method creates HTML (HyperText Markup Language) document with a message of each skipped test case.
		/// It saves a file with the name "Skipped.html" into the given directory.
		/// </summary>
		/// <param name="project">of test results to report</param>
		/// <param name="directory">directory where to save result files</param>
		public static void CreateSkippedTestCaseMessagesAsHtmlDocuments(TestProject project, string application, string directory) {

			// Call the parameterized public method
			CreateTestCaseMessagesAsHtmlDocuments(project, application, directory, NUnitResults.Skipped.ToString());
		}

		/// <summary>
		/// This method creates a list of strings that compose the HTML-document with test results for a test suite
		/// category.
		/// </summary>
		/// <param name="project">of test results to report</param>
		/// <param name="application">a cool name of the test application</param>
		/// <param name="category">of test suites to report</param>
		/// <returns>a generic list of strings that compose the HTML code</returns>
		internal static List<string> CreateTestSuiteCodeLines(TestProject project, string application, string category) {

			// Create a list of lines
			List<string> report = new List<string>();

			// Create the HTML header
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlHeader(application, category));

			// Create report on a test suite statistics
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfTestSuiteStatisticsAsHtmlCode(project, category, null));

			// Create report of the test cases in the category
			report.AddRange(TestReportHtmlGenerator.GetDataTableOfTestCasesAsHtmlCode(project, "..\\" + TestReportTestCaseGenerator.TestCaseFolder + "\\", "Overview", category, null));

			// Create a list of HTML links for the HTML footer
			var homeLink = new List<string>();
			// Category pages live one level down in TestSuites, so the home link climbs one folder
			// with "..\\". The test case links above use the same prefix to reach the sibling
			// TestCases folder. Only a Home link is added here, because the message pages are not
			// linked from the category pages.
			homeLink.Add(TestReportHtmlGenerator.GetFormattedHtmlLink("..\\" + TestReportTestPlanGenerator.HomePage, "[Home]"));

			// Add lines for html links
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlLinks(homeLink));

			// Create the HTML footer
			report.AddRange(TestReportHtmlGenerator.GetFormattedHtmlFooter());

			// Return the list of formatted code lines
			return report;
		}
	}
}
