/*
 * Checks the HTML test report built from a saved NUnit result, and how several result files
 * holding the same fixtures are combined. Each test copies Data\Results from the test binaries
 * into a new temp solution folder, so output never lands beside the original files.
 */
using System;
using System.IO;
using Renroria.Xml.NunitParser;
using Xunit;

namespace FenleLia.Tests
{
    /// <summary>
    /// The NUnit result in Data\Results was written by nunit3-console for a run with a passed, a
    /// failed, an ignored and an inconclusive test and a fixture screenshot.
    /// </summary>
    public class TestReportTests
    {
        [Fact]
        public void ResultFilesBecomeTheHtmlTestReport()
        {
            // The report is written under Results\TestReport in the copied solution.
            string solution = CopyResults();
            var configuration = FrameworkManagerProject.CreateDefaultSpiderConfiguration();
            configuration.ProjectName = "Shop";
            configuration.SolutionPath = solution;

            FrameworkManagerProject.OnGenerateTestReport(configuration);

            string report = Path.Combine(solution, "Results", "TestReport");
            string index = File.ReadAllText(Path.Combine(report, "Index.html"));
            // Index gives the totals and links each suite. Screenshots are copied into Images and
            // referenced from the test case page by a path relative to TestCases.
            Assert.Contains("1 Failed, 1 Inconclusive, 1 Skipped, 2 Passed Tests", index);
            Assert.Contains("<a href='TestSuites\\LoginTests.html'>LoginTests</a>", index);
            Assert.True(File.Exists(Path.Combine(report, "TestSuites", "PageTests.html")));
            Assert.True(File.Exists(Path.Combine(report, "Images", "LoginTests.png")));

            string loginTests = File.ReadAllText(Path.Combine(report, "TestCases", "LoginTests.html"));
            Assert.Contains("<img src=\"..\\Images\\LoginTests.png\"", loginTests);
            Assert.Contains("Login( user )", loginTests);
            // Each case page links back to its suite.
            Assert.Contains("TestSuites\\LoginTests.html'>[Back]", loginTests);

            // Failure, skip and inconclusive messages go to their own pages, with apostrophes
            // HTML-encoded as &#39;.
            Assert.Contains("WebButton &#39;Send&#39; expected to be found", File.ReadAllText(Path.Combine(report, "Failed.html")));
            Assert.Contains("Method may contain data destructive behaviour...", File.ReadAllText(Path.Combine(report, "Skipped.html")));
            Assert.Contains("The note is shown only on weekdays", File.ReadAllText(Path.Combine(report, "Inconclusive.html")));
        }

        [Fact]
        public void AFixtureInSeveralResultFilesCountsOnceFromTheNewest()
        {
            string results = Path.Combine(CopyResults(), "Results");
            var project = new TestProject();
            project.SetupDefaultMapOfCategorySortIds();
            project.LoadNUnitXmlFile(Path.Combine(results, "NunitShop.Web.API.xml"));
            // Older.xml repeats every fixture of the first file with each failure turned into a
            // pass, and it is loaded second.
            File.WriteAllText(Path.Combine(results, "Older.xml"), File.ReadAllText(Path.Combine(results, "NunitShop.Web.API.xml")).Replace("result=\"Failed\"", "result=\"Passed\""));
            project.LoadNUnitXmlFile(Path.Combine(results, "Older.xml"));

            // The asserts expect no extra suites, categories in sorted order, and the
            // ContactPageTests failure still counted once.
            Assert.Equal(2, project.ListOfTestSuites.Count);
            Assert.Equal(new[] { "LoginTests", "PageTests" }, project.CreateListOfCategories());
            Assert.Equal(1, project.ListOfTestSuites.Find(suite => suite.Name == "ContactPageTests").GetNumberOfFailedTests());
        }

        /// <summary>
        /// Returns the new solution folder, whose Results folder holds copies of every file in
        /// Data\Results.
        /// </summary>
        private static string CopyResults()
        {
            string solution = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(Path.Combine(solution, "Results"));
            foreach (string file in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Results")))
                File.Copy(file, Path.Combine(solution, "Results", Path.GetFileName(file)));
            return solution;
        }
    }
}
