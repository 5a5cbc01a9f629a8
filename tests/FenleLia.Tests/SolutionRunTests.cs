/*
 * Runs the whole pipeline against a local site. It crawls the site, generates the object
 * repository and tests, builds the solution, runs the tests in three modes and checks the NUnit
 * result files. Finally it breaks a source file and expects the build to fail. Categories reads
 * the fixture categories out of a result file.
 */
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Renroria.Web.ObjectRepository;
using Renroria.Web.Spider;
using Xunit;

namespace FenleLia.Tests
{
    /// <summary>
    /// Needs the tools the README's test command names: NUGET, MSBUILD, NUNITCONSOLE,
    /// RENRORIA_LIBRARY_PATH and the cmd.exe stand-in on the PATH.
    /// </summary>
    public class SolutionRunTests
    {
        [Fact]
        public void GeneratedSolutionBuildsAndItsTestsRunAgainstTheSite()
        {
            using (var site = new TestSite())
            {
                // The site serves login.html, which becomes the start address of the crawl.
                SpiderConfiguration configuration = CodeGenerationTests.CreateSolution(site.Url + "login.html");
                configuration.Headless = true;
                configuration.EnableObjectRepositoryAsXmlFile = true;
                configuration.SetupConfigurationWebSiteExplorer();
                var repository = new GenericObjectRepository();
                // The spider fills the empty repository, which then feeds both code generation and
                // test generation.
                new GenericSpider(configuration, repository).Execute();
                FrameworkManagerProject.OnCodeGeneration(configuration, repository);
                FrameworkManagerProject.OnTestGeneration(configuration, repository);

                string tests = configuration.GetTestGeneratorPath();
                string results = Path.Combine(configuration.SolutionPath, "Results");
                // OnBuild returns an exit code. 0 is expected, and the test assembly must then
                // exist under bin\Debug.
                Assert.Equal(0, FrameworkManagerProject.OnBuild(configuration));
                Assert.True(File.Exists(Path.Combine(tests, "bin", "Debug", "Shop.Web.API.Tests.dll")));

                // Mode 1 on the tests folder runs the whole assembly into NunitShop.Web.API.xml.
                // Mode 2 runs one category folder and mode 3 runs one test file, each writing
                // Nunit plus that name as its result file.
                Assert.Equal(0, FrameworkManagerProject.OnRunTest(configuration, 1, tests, false, null));
                Assert.Contains("PageTests", Categories(Path.Combine(results, "NunitShop.Web.API.xml")));
                Assert.Contains("LoginTests", Categories(Path.Combine(results, "NunitShop.Web.API.xml")));

                Assert.Equal(0, FrameworkManagerProject.OnRunTest(configuration, 2, Path.Combine(tests, "MenuTests"), false, null));
                Assert.Equal(new[] { "MenuTests" }, Categories(Path.Combine(results, "NunitMenuTests.xml")));

                string loginTests = Path.Combine(tests, "LoginTests", "LoginTests.cs");
                Assert.Equal(0, FrameworkManagerProject.OnRunTest(configuration, 3, loginTests, false, null));
                Assert.Equal(new[] { "LoginTests" }, Categories(Path.Combine(results, "NunitLoginTests.xml")));
                // The result file is deleted so the second run has to write it again. That run,
                // with the fourth argument true, is also expected to leave LoginTests.wmv.
                File.Delete(Path.Combine(results, "NunitLoginTests.xml"));
                Assert.Equal(0, FrameworkManagerProject.OnRunTest(configuration, 3, loginTests, true, null));
                Assert.Equal(new[] { "LoginTests" }, Categories(Path.Combine(results, "NunitLoginTests.xml")));
                Assert.True(File.Exists(Path.Combine(results, "LoginTests.wmv")));

                // Appending text that is not C# to a generated page class should make the next
                // build return nonzero.
                File.AppendAllText(Path.Combine(configuration.GetCodeGeneratorPath(), "LoginPage.cs"), "this is no C#");
                Assert.NotEqual(0, FrameworkManagerProject.OnBuild(configuration));
            }
        }

        /// <summary>
        /// Takes the TestFixture suites that were not ignored and collects the distinct values of
        /// their Category properties.
        /// </summary>
        private static string[] Categories(string resultFile)
        {
            return XDocument.Load(resultFile).Descendants("test-suite").Where(s => (string)s.Attribute("type") == "TestFixture" && (string)s.Attribute("runstate") != "Ignored")
                .SelectMany(s => s.Elements("properties").Elements("property").Where(p => (string)p.Attribute("name") == "Category").Select(p => (string)p.Attribute("value"))).Distinct().ToArray();
        }
    }
}
