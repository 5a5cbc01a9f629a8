/*
 * Builds, as a list of C# source lines, a partial NUnit base fixture class for Selenium-driven web
 * tests, with screenshot and screencast support. GenerateBaseTestFixtureClass checks the
 * configuration and joins the output of the other four methods in a fixed order: usings, then the
 * namespace and class header with its fields, then one-time and per-test setup, then one-time and
 * per-test teardown, then the helper methods. The namespace and class braces opened by the header
 * are closed only at the end of the last block, so the parts form valid code only when joined in
 * that order.
 */
using System;
using System.Collections.Generic;

namespace Renroria.Web.TestGenerator
{
    internal class GenericTestGeneratorBaseTestFixture
    {
        /// <summary>
        /// Throws ArgumentException when the configuration or its ProjectName is null. Other values
        /// the parts insert, such as NameSpaceTests and BaseTestFixtureName, are not checked here,
        /// and a null one is written as an empty string.
        /// </summary>
        internal static List<string> GenerateBaseTestFixtureClass(TestGeneratorConfiguration configuration)
        {
            if (configuration == null)
                throw new ArgumentException($"Configuration must have a value...");

            if (configuration.ProjectName == null)
                throw new ArgumentException($"Configuration ProjectName must have a value...");

            List<string> lines = new List<string>();

            lines.AddRange(GenerateBaseTestFixureUsings());
            lines.AddRange(GenerateBaseTestFixtureClasCodeLines(configuration));
            lines.AddRange(GenerateBaseTestFixtureOneTimeSetup(configuration));
            lines.AddRange(GenerateBaseTestFixtureOneTimeTearDown(configuration));
            lines.AddRange(GenerateBaseTestFixtureClassEnding(configuration));

            return lines;
        }

        /// <summary>
        /// Each emitted using backs a type the generated class names, such as ScreenCaptureJob,
        /// Registry, TestContext, WebDriverException and FileInfo.
        /// </summary>
        internal static List<string> GenerateBaseTestFixureUsings()
        {
            List<string> lines = new List<string>();

            lines.Add($"using Microsoft.Expression.Encoder.ScreenCapture;");
            lines.Add($"using Microsoft.Win32;");
            lines.Add($"using NUnit.Framework;");
            lines.Add($"using NUnit.Framework.Interfaces;");
            lines.Add($"using OpenQA.Selenium;");
            lines.Add($"using System;");
            lines.Add($"using System.Collections.Generic;");
            lines.Add($"using System.IO;");
            lines.Add($"using Renroria.Logger;");
            lines.Add($"using Renroria.Web.ApplicationControllers;");

            return lines;
        }

        /// <summary>
        /// Emits the namespace and class header, the fields and an empty constructor, and leaves
        /// both braces open. For example, with BaseTestFixtureName "ShopBase" it writes "public
        /// partial class ShopBase" and a logger created from typeof(ShopBase).
        /// </summary>
        internal static List<string> GenerateBaseTestFixtureClasCodeLines(TestGeneratorConfiguration configuration)
        {
            List<string> lines = new List<string>();

            lines.Add($"");
            lines.Add($"namespace {configuration.NameSpaceTests}");
            lines.Add($"{{");
            // Being partial, the generated class can have more members added in another file.
            lines.Add($"public partial class " + configuration.BaseTestFixtureName);
            lines.Add($"{{");
            lines.Add($"protected static ILogger logger = LoggerFactory.Create(typeof(" + configuration.BaseTestFixtureName + "));");
            lines.Add($"");
            lines.Add($"public WebApplicationController Controller {{ get; private set; }}");
            lines.Add($"");
            // At run time the generated fixture reads every switch and path (ScreenCasts,
            // ScreenShots, StatusMessages, the output paths) from this instance, not from the
            // generator's TestGeneratorConfiguration.
            lines.Add($"protected BaseTestFixtureConfiguration configuration = new BaseTestFixtureConfiguration();");
            // Stays null unless StartScreenCast gets past its checks, and StopScreenCast relies on
            // that null to do nothing.
            lines.Add($"protected ScreenCaptureJob screenCaptureJob;");
            lines.Add($"");
            // A protected constructor means only derived fixtures can create the class.
            lines.Add($"protected " + configuration.BaseTestFixtureName + "()");
            lines.Add($"{{");
            lines.Add($"}}");

            return lines;
        }

        internal static List<string> GenerateBaseTestFixtureOneTimeSetup(TestGeneratorConfiguration configuration)
        {
            List<string> lines = new List<string>();

            lines.Add($"");
            lines.Add($"[OneTimeSetUp]");
            lines.Add($"protected void BaseOneTimeSetup()");
            lines.Add($"{{");
            // The emitted one-time setup creates and starts the controller before the screencast
            // begins and before the virtual OneTimeSetup hook runs, so derived fixtures find
            // Controller already running.
            lines.Add($"Controller = WebApplicationController.CreateApplicationController(configuration.GetApplicationControllerConfiguration());");
            lines.Add($"Controller.Start();");
            lines.Add($"");
            lines.Add($"if (configuration.ScreenCasts)");
            lines.Add($"StartScreenCast();");
            lines.Add($"");
            lines.Add($"Settings.SetHighlight(configuration.Highlight);");
            lines.Add($"Settings.SetHighlightTimeOut(configuration.HighlightTimeout);");
            lines.Add($"");
            lines.Add($"OneTimeSetup();");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"protected virtual void OneTimeSetup()");
            lines.Add($"{{");
            lines.Add($"}}");
            lines.Add($"");
            // The [SetUp] and [TearDown] wrappers forward to empty virtual methods, so derived
            // fixtures override Setup or TearDown without applying NUnit attributes themselves.
            lines.Add($"[SetUp]");
            lines.Add($"protected void BaseSetup()");
            lines.Add($"{{");
            lines.Add($"Setup();");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"protected virtual void Setup()");
            lines.Add($"{{");
            lines.Add($"}}");

            return lines;
        }

        internal static List<string> GenerateBaseTestFixtureOneTimeTearDown(TestGeneratorConfiguration configuration)
        {
            List<string> lines = new List<string>();

            lines.Add($"");
            lines.Add($"[OneTimeTearDown]");
            lines.Add($"protected void BaseOneTimeTeardown()");
            lines.Add($"{{");
            lines.Add($"if (configuration.StatusMessages)");
            lines.Add($"{{");
            lines.Add($"string message;");
            lines.Add($"");
            lines.Add($"if (TestContext.CurrentContext.Result.Outcome.Status.Equals(TestStatus.Failed))");
            // Within the interpolated string, {{0}} gives {0} and \\\" gives \", so the emitted
            // line is message = String.Format("Testcase \"{0}\" has failed during execution...",
            // TestContext.CurrentContext.Test.Name);
            lines.Add($"message = String.Format(\"Testcase \\\"{{0}}\\\" has failed during execution...\", TestContext.CurrentContext.Test.Name);");
            lines.Add($"else");
            lines.Add($"message = String.Format(\"Testcase \\\"{{0}}\\\" was successfully executed...\", TestContext.CurrentContext.Test.Name);");
            lines.Add($"");
            lines.Add($"Controller.WaitMessageBox(message);");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"if (configuration.ScreenCasts)");
            lines.Add($"StopScreenCast();");
            lines.Add($"");
            lines.Add($"if (configuration.ScreenShots)");
            lines.Add($"SaveScreenShot();");
            lines.Add($"");
            lines.Add($"OneTimeTearDown();");
            lines.Add($"");
            // Stop is emitted last, after SaveScreenShot, which uses the running controller to
            // take the picture, and after the derived OneTimeTearDown hook.
            lines.Add($"Controller.Stop();");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"protected virtual void OneTimeTearDown()");
            lines.Add($"{{");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"[TearDown]");
            lines.Add($"protected void BaseTearDown()");
            lines.Add($"{{");
            lines.Add($"TearDown();");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"protected virtual void TearDown()");
            lines.Add($"{{");
            lines.Add($"}}");

            return lines;
        }

        /// <summary>
        /// Emits the screenshot, screencast and file-name helpers, then the braces that close the
        /// class and namespace the header opened.
        /// </summary>
        internal static List<string> GenerateBaseTestFixtureClassEnding(TestGeneratorConfiguration configuration)
        {
            List<string> lines = new List<string>();

            lines.Add($"");
            lines.Add($"protected void SaveScreenShot()");
            lines.Add($"{{");
            // When no screenshot path is configured, the generated method returns without creating
            // a directory or a file.
            lines.Add($"if (String.IsNullOrEmpty(configuration.ScreenShotsPath))");
            lines.Add($"return;");
            lines.Add($"");
            lines.Add($"string name = GetValidOutputFileName(TestContext.CurrentContext.Test.Name);");
            lines.Add($"");
            // The emitted format is "{0}\\{1}.{2}", so a path "Shots" and a test named "Login
            // Test" give Shots\LoginTest.png.
            lines.Add($"FileInfo fileInfo = new FileInfo(String.Format(\"{{0}}\\\\{{1}}.{{2}}\", configuration.ScreenShotsPath, name, \"png\"));");
            lines.Add($"");
            lines.Add($"if (!fileInfo.Directory.Exists)");
            lines.Add($" fileInfo.Directory.Create();");
            lines.Add($"");
            lines.Add($"try");
            lines.Add($"{{");
            // A screenshot is taken for a failed test, and for any other outcome only when
            // ScreenShotsPreservePassed is set.
            lines.Add($"if (TestContext.CurrentContext.Result.Outcome.Status.Equals(TestStatus.Failed) || configuration.ScreenShotsPreservePassed)");
            lines.Add($"{{");
            lines.Add($"Controller.SaveScreenShot(fileInfo.FullName);");
            lines.Add($"");
            lines.Add($"logger.Info(\"ScreenShot has been saved...\");");
            lines.Add($"logger.Info(fileInfo.FullName);");
            lines.Add($"");
            lines.Add($"if (TestContext.CurrentContext.Result.Outcome.Status.Equals(TestStatus.Failed))");
            lines.Add($"logger.Info(\"Testcase failed during execution...\");");
            lines.Add($"}}");
            lines.Add($"}}");
            // A WebDriverException thrown while capturing is caught and dropped, so teardown still
            // goes on to OneTimeTearDown and Controller.Stop.
            lines.Add($"catch (WebDriverException)");
            lines.Add($"{{");
            lines.Add($"}}");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"protected void StartScreenCast()");
            lines.Add($"{{");
            lines.Add($"if (String.IsNullOrEmpty(configuration.ScreenCastsPath))");
            lines.Add($"return;");
            lines.Add($"");
            // Throws KeyNotFoundException before any file work when this registry key is missing,
            // which ends the one-time setup.
            lines.Add($"if (Registry.ClassesRoot.OpenSubKey(\"Expression.Encoder.ProjectFile\") == null)");
            lines.Add($"throw new KeyNotFoundException(\"The Microsoft Expression Encoder SDK is not installed - Please download and install...\");");
            lines.Add($"");
            lines.Add($"string name = GetValidOutputFileName(TestContext.CurrentContext.Test.Name);");
            lines.Add($"");
            lines.Add($"FileInfo fileInfo = new FileInfo(String.Format(\"{{0}}\\\\{{1}}.{{2}}\", configuration.ScreenCastsPath, name, \"wmv\"));");
            lines.Add($"");
            lines.Add($"if (!fileInfo.Directory.Exists)");
            lines.Add($"fileInfo.Directory.Create();");
            lines.Add($"");
            // A .wmv file left from an earlier run with the same test name is deleted before the
            // new capture starts.
            lines.Add($"if (File.Exists(fileInfo.FullName))");
            lines.Add($"File.Delete(fileInfo.FullName);");
            lines.Add($"");
            lines.Add($"screenCaptureJob = new ScreenCaptureJob();");
            lines.Add($"screenCaptureJob.OutputScreenCaptureFileName = fileInfo.FullName;");
            lines.Add($"screenCaptureJob.Start();");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"protected void StopScreenCast()");
            lines.Add($"{{");
            // The job is null when casting was off or the path was empty, and then nothing is
            // stopped or logged.
            lines.Add($"if (screenCaptureJob == null)");
            lines.Add($"return;");
            lines.Add($"");
            lines.Add($"screenCaptureJob.Stop();");
            lines.Add($"");
            lines.Add($"if (!configuration.ScreenCastsPreservePassed)");
            lines.Add($"{{");
            // Unless ScreenCastsPreservePassed is set, recordings of passed or skipped tests are
            // deleted, so only other outcomes, such as failures, keep their file.
            lines.Add($"if (TestContext.CurrentContext.Result.Outcome.Status.Equals(TestStatus.Passed) || TestContext.CurrentContext.Result.Outcome.Status.Equals(TestStatus.Skipped))");
            lines.Add($"File.Delete(screenCaptureJob.OutputScreenCaptureFileName);");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"logger.Info(\"ScreenCast has been saved...\");");
            lines.Add($"logger.Info(screenCaptureJob.OutputScreenCaptureFileName);");
            lines.Add($"}}");
            lines.Add($"");
            lines.Add($"protected string GetValidOutputFileName(string name)");
            lines.Add($"{{");
            // Splitting on invalid file-name characters and joining with "" removes them, and the
            // spaces are then removed too. For example, "Check a/b" becomes "Checkab".
            lines.Add($"return name = String.Join(\"\", name.Split(Path.GetInvalidFileNameChars())).Replace(\" \", \"\");");
            lines.Add($"}}");
            // These two braces close the class and namespace opened in
            // GenerateBaseTestFixtureClasCodeLines.
            lines.Add($"}}");
            lines.Add($"}}"); 

            return lines;
        }
    }
}
