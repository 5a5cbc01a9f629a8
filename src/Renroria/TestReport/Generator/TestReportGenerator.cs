using Renroria.Web.TestReport.Generator;

namespace Renroria.TestReport.Generator {
	/// <summary>
	/// This class provides methods that generate HTML documents that report detailed results
	/// for test suites and test cases in a test project that were executed by NUnit.
	/// </summary>
	public static class TestReportGenerator {

		/// <summary>
		/// This method must be invoked upon finishing a test run performed by NUnit.
		/// Upon invocation the method generates many HTML (HyperText Markup Language) documents for
		/// the test project directory, the test suite sub directory and the test case sub directory
		/// that contain detail information on the actually executed tests as well as links between them.
		/// </summary>
		/// <param name="project">of test results to report</param>
		/// <param name="application">a cool name of the application to test</param>
		/// <param name="directory">directory where to save result files</param>
		public static void CreateTestReportDocuments(Xml.NunitParser.TestProject project, string application, string directory) {

			/* Create the main test plain dashboard program which is the home page that summarizes
			   all test results from test suites and test cases.
			   The result file is called "Index.html" and it is saved within the given directory. */
			TestReportTestPlanGenerator.CreateTestPlanAsHtmlDocument(project, application, directory);

			/* Create a test suite drill down program that displays all results of all test cases in a specific test suite.
			   Each result file is called "<category>.html" and it is saved within the folder "TestSuites". */
			TestReportTestSuiteGenerator.CreateTestSuitesAsHtmlDocuments(project, application, directory);

			/* Create a detailed test case report that shows the setup step, all provides tests and
			   potential messages displayed by failed test cases.
			   Eachh test case result is called "<suite name>.html" and it is saved within the folder "TestCases". */
			TestReportTestCaseGenerator.CreateTestCasesAsHtmlDocuments(project, application, directory);

			/* Create a message report that displays details on executed failing test cases in the generated NUnit
			   test project. It is called "Failed.html" and it is saved within the given directory. */
			TestReportTestSuiteGenerator.CreateFailedTestCaseMessagesAsHtmlDocuments(project, application, directory);

			/* Create a message report that displays details on executed inconclusive test cases in the generated
			   NUnit test project. It is called "Inconclusive.html" and it is saved within the given directory. */
			TestReportTestSuiteGenerator.CreateInconclusiveTestCaseMessagesAsHtmlDocuments(project, application, directory);

			/* Create a message report that displays details on executed skipped test cases in the generated
			   NUnit test project. It is called "Skipped.html" and it is saved within the given directory. */
			TestReportTestSuiteGenerator.CreateSkippedTestCaseMessagesAsHtmlDocuments(project, application, directory);
		}
	}
}
