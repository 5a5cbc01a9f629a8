/*
 * Runs a web test automation workflow that shares one SpiderConfiguration. A default crawl setup
 * lists the page controls to look for, and the solution builder sets the project name, URL,
 * credentials and solution path. The spider then generates page code or tests into folders that
 * are cleared first. After that the solution is built, NUnit tests are run at project, category or
 * class scope, and a report is made from the results. The Results folder under SolutionPath links
 * these last steps: the build uses it as its working directory, each test run writes an
 * Nunit-prefixed XML file there, and the report reads those files and copies images and movies
 * from it.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Renroria.Web.HtmlUtilities;
using System.Linq;
using System.IO;
using Renroria.Xml.NunitParser;
using Renroria.Web.Enroller;
using System.Diagnostics;
using Renroria.Web.CodeGenerator;
using System.Management;
using Renroria.Web.Spider;
using Renroria.Web.ObjectRepository;
using Renroria.Web.TestGenerator;
using FenleLia.Utilities;
using Renroria.SolutionBuilder.Generator;
using Renroria.TestReport.Generator;

namespace FenleLia
{
    /// <summary>
    /// Holds only static methods, and the SpiderConfiguration passed in is the state they share.
    /// Several methods write into it (ProjectName, Url, credentials, commands, WindowSize), and
    /// later calls read those values back.
    /// </summary>
    internal class FrameworkManagerProject
    {
        /// <summary>
        /// CreateDefaultSpiderConfiguration()
        /// </summary>
        /// <returns>SpiderConfiguration configuration</returns>
        internal static SpiderConfiguration CreateDefaultSpiderConfiguration()
        {
            var configuration = new SpiderConfiguration();
            // Each call builds a fresh configuration whose ProjectName starts empty;
            // OnSolutionBuilder is one place that fills it in.
            configuration.ProjectName = "";
            // Pages are named and told apart by their title and location.
            configuration.IncludeIdentifierTitle = true;
            configuration.IncludeIdentifierLocation = true;
            //Ignore Href control
            var ignore = new SpiderConfigurationCrawlerControl();
            // This crawler control is registered by name only, with no locator or type set here.
            ignore.Name = "WebCrawlerLinkByHref";
            configuration.AddCrawlerControl(ignore);
            //Using panel control
            var panel = new SpiderConfigurationPaneControl();
            panel.Name = "ContentPage";
            panel.Locator = "//body";
            panel.Type = ControlType.None;
            // The crawler follows the links found in the pane on every page, and a page met again
            // adds to the page already enrolled.
            panel.Descend = true;
            panel.Dynamic = true;

            configuration.AddPaneControl(panel);
            //Determine controls
            //Hidden
            var hidden = new SpiderConfigurationControl();
            // Hidden inputs get a locator but no Type or Attribute, unlike every other control
            // registered below.
            hidden.Locator = ".//input[@type='hidden']";
            configuration.AddWebControl(hidden);
            //Button
            var button = new SpiderConfigurationControl();
            button.Locator = ".//input[@type='button'] | .//button";
            button.Type = "WebButton";
            // Attribute lists element attributes separated by semicolons, here four of them: id,
            // name, text and value.
            button.Attribute = "id;name;text;value";
            configuration.AddWebControl(button);
            //Submit
            var submit = new SpiderConfigurationControl();
            submit.Locator = ".//input[@type='submit'] | .//input[@type='reset'] | .//input[@type='search']";
            submit.Type = "WebButton";
            submit.Attribute = "id;name;value";
            configuration.AddWebControl(submit);
            //Radio Button
            var radiobutton = new SpiderConfigurationControl();
            radiobutton.Locator = ".//input[@type='radio']";
            radiobutton.Type = "WebRadioButton";
            radiobutton.Attribute = "id;name,value";
            configuration.AddWebControl(radiobutton);
            //CheckBox
            var checkbox = new SpiderConfigurationControl();
            checkbox.Locator = ".//input[@type='checkbox']";
            checkbox.Type = "WebCheckBox";
            checkbox.Attribute = "id;name";
            configuration.AddWebControl(checkbox);
            //TextBox
            var textbox = new SpiderConfigurationControl();
            // This locator matches every input element, including the hidden, button, submit,
            // radio and checkbox inputs already matched above, and every textarea.
            textbox.Locator = ".//input | .//textarea";
            textbox.Type = "WebTextBox";
            textbox.Attribute = "id;name";
            configuration.AddWebControl(textbox);
            //ComboBox
            var combobox = new SpiderConfigurationControl();
            // The two select locators split on the multiple attribute. A select without it is a
            // combo box and one with it is a list box, so no select matches both.
            combobox.Locator = ".//select[not(@multiple)]";
            combobox.Type = "WebComboBox";
            combobox.Attribute = "id;name";
            configuration.AddWebControl(combobox);
            //ListBox
            var listbox = new SpiderConfigurationControl();
            listbox.Locator = ".//select[@multiple]";
            listbox.Type = "WebListBox";
            listbox.Attribute = "id;name";
            configuration.AddWebControl(listbox);
            //Link
            var link = new SpiderConfigurationControl();
            link.Locator = ".//a";
            link.Type = "WebLink";
            link.Attribute = "id;name;text;href";
            configuration.AddWebControl(link);
            //Table
            var table = new SpiderConfigurationControl();
            // Only tables with a thead child element match; a table made of plain rows is not
            // registered.
            table.Locator = ".//table[child::thead]";
            table.Type = "WebTable";
            table.Attribute = "id;name;class";
            configuration.AddWebControl(table);
            //Screenshots
            configuration.EnableScreenshots = true;
            return configuration;
        }

        /// <summary>
        /// OnCodeGeneration
        /// </summary>
        /// <param name="configuration">configuration</param>
        /// <param name="objectRepository">GenericObjectRepository objectRepository</param>
        internal static void OnCodeGeneration(SpiderConfiguration configuration, GenericObjectRepository objectRepository)
        {
            //Setup configuration
            configuration.SetupConfigurationCodeGeneration(true);
            configuration.IncludeHeaderComment = true;
            //Delete directories
            var directories = new List<string>();
            // Each of these folders under the code generator path is removed with all its contents
            // before the spider runs, so files from an earlier run are not left beside the new
            // ones.
            directories.Add("Models");
            directories.Add("Menus");
            directories.Add("Components");
            directories.Add("Pages");
            foreach (var directory in directories)
            {
                // Paths are joined with a literal backslash. For a generator path C:\Work\Shop.Web
                // and the folder Models, this checks C:\Work\Shop.Web\Models.
                if (Directory.Exists(configuration.GetCodeGeneratorPath() + @"\" + directory))
                {
                    Directory.Delete(configuration.GetCodeGeneratorPath() + @"\" + directory, true);
                }
            }
            //Execute spider
            new GenericSpider(configuration, objectRepository).Execute();
            //Exclude and include source files
            VisualStudioUtilities.RemoveSourceFilesInProject(configuration.GetCodeGeneratorPath());
            // Both project updates run after the spider, and removal comes before addition, so the
            // project's source list is taken out and put back once the new files exist.
            VisualStudioUtilities.AddSourceFilesInProject(configuration.GetCodeGeneratorPath());
        }

        /// <summary>
        /// OnTestGeneration()
        /// </summary>
        /// <param name="configuration">SpiderConfiguration configuration</param>
        /// <param name="objectRepository">GenericObjectRepository objectRepository</param>
        internal static void OnTestGeneration(SpiderConfiguration configuration, GenericObjectRepository objectRepository)
        {
            //Setup configuration
            configuration.SetupConfigurationTestGeneration();
            configuration.IncludeHeaderComment = true;
            //Delete directories
            var directories = new List<string>();
            // Follows the same order as code generation, but under the test generator path and
            // with these eight test folders.
            directories.Add("Factories");
            directories.Add("LoginTests");
            directories.Add("MenuTests");
            directories.Add("ComponentTests");
            directories.Add("PageTests");
            directories.Add("NavigationTests");
            directories.Add("FillFormTests");
            directories.Add("RecordTests");
            foreach (var directory in directories)
            {
                if (Directory.Exists(configuration.GetTestGeneratorPath() + @"\" + directory))
                {
                    Directory.Delete(configuration.GetTestGeneratorPath() + @"\" + directory, true);
                }
            }
            //Execute spider
            new GenericSpider(configuration, objectRepository).Execute();
            //Exclude and include source files
            VisualStudioUtilities.RemoveSourceFilesInProject(configuration.GetTestGeneratorPath());
            VisualStudioUtilities.AddSourceFilesInProject(configuration.GetTestGeneratorPath());
        }
        /// <summary>
        /// OnBuild()
        /// </summary>
        /// <param name="configuration">SpiderConfiguration configuration</param>
        /// <returns>exitCode</returns>
        internal static int OnBuild(SpiderConfiguration configuration)
        {
            // For SolutionPath C:\Work and ProjectName Shop, the solution file is
            // C:\Work\Shop.sln.
            var solutionFile = System.IO.Path.Combine(configuration.SolutionPath, configuration.ProjectName + ".sln");
            // Results is created if missing so the build has a working directory; the test run and
            // the report use the same folder.
            var workingDirectory = System.IO.Path.Combine(configuration.SolutionPath, "Results");
            if (!Directory.Exists(workingDirectory))
            {
                Directory.CreateDirectory(workingDirectory);
            }

            VisualStudioBuildConfiguration buildConfiguration = new VisualStudioBuildConfiguration
            {
                SolutionFile = solutionFile,
                WorkingDirectory = workingDirectory,
            };
            // The build's exit code is returned unchanged.
            return VisualStudioUtilities.BuildVisualStudioSolution(buildConfiguration);
        }
        /// <summary>
        /// OnRunTest()
        /// </summary>
        /// <param name="configuration">SpiderConfiguration configuration</param>
        /// <param name="imageIndex">int imageIndex</param>
        /// <param name="filePath">string filePath</param>
        /// <param name="runTestsAsDebug">bool runTestsAsDebug</param>
        /// <param name="browserSize">string browserSize</param>
        /// <returns>int exitCode</returns>
        internal static int OnRunTest(SpiderConfiguration configuration, int imageIndex, string filePath, bool runTestsAsDebug, string browserSize)
        {
            var workingDirectory = System.IO.Path.Combine(configuration.SolutionPath, "Results");
            // A whole-project run deletes the Results folder, including all earlier output and
            // screenshots. Category and class runs keep it and add to it.
            if (imageIndex == (int)TestTypes.Project && Directory.Exists(workingDirectory))
            {
                Directory.Delete(workingDirectory, true);
            }
            if (!Directory.Exists(workingDirectory))
            {
                Directory.CreateDirectory(workingDirectory);
            }
            // The browser size is also stored on the shared configuration, so it stays there after
            // this call.
            configuration.WindowSize = browserSize;
            // Configuration
            NunitConsoleRunConfiguration runConfiguration = new NunitConsoleRunConfiguration();
            // Tests run from the Debug output of the test project. For ProjectName Shop, this is
            // bin\Debug\Shop.Web.API.Tests.dll under the test generator path.
            runConfiguration.SourceFile =  System.IO.Path.Combine(
                configuration.GetTestGeneratorPath(), 
                $@"bin\Debug\{configuration.ProjectName}.Web.API.Tests.dll");
            // For filePath C:\Tests\LoginTests.cs the result file is Results\NunitLoginTests.xml.
            // The Nunit prefix is what the Nunit*.xml pattern in OnGenerateTestReport matches, and
            // repeat runs for the same file give the same name.
            runConfiguration.OutputFile = System.IO.Path.Combine(
                workingDirectory, 
                "Nunit" + System.IO.Path.GetFileNameWithoutExtension(filePath) + ".xml");
            runConfiguration.TestType = "";
            runConfiguration.TestName = "";
            runConfiguration.ApplicationUrl = configuration.Url;
            runConfiguration.BrowserType = configuration.Browser;
            runConfiguration.BrowserWindowSize = configuration.WindowSize;
            runConfiguration.BrowserHeadless = configuration.Headless;
            runConfiguration.ScreenShots = true;
            runConfiguration.ScreenShotsPreservePassed = true;
            runConfiguration.ScreenCasts = false;
            runConfiguration.ScreenCastsPreservePassed = true;
            runConfiguration.Highlight = false;
            runConfiguration.HighlightTimeOut = 250;
            runConfiguration.Delay = false;
            runConfiguration.DelayTimeOut = 500;
            runConfiguration.StatusMessages = true;
            //Read if run tests as demo
            if (runTestsAsDebug)
            {
                // Debug mode turns on highlighting, with a 500 timeout in place of 250, and turns
                // on screen casts. Screenshots stay on in both modes.
                runConfiguration.Highlight = true;
                runConfiguration.HighlightTimeOut = 500;
                runConfiguration.ScreenCasts = true;
                runConfiguration.ScreenCastsPreservePassed = true;
            }
            //Run test
            int exitCode = 1;
            if (imageIndex == (int)TestTypes.Project)
            {
                // Solution
                runConfiguration.TestType = NunitConsoleRunConfiguration.NunitOptions.Project.ToString();
                runConfiguration.TestName = "";
                exitCode = NunitConsoleUtilities.RunNunitTest(runConfiguration);
            }
            else if (imageIndex == (int)TestTypes.Category)
            {
                //Single File
                runConfiguration.TestType = NunitConsoleRunConfiguration.NunitOptions.Category.ToString();
                // A category run uses the file name without its extension as the category; for
                // C:\Tests\LoginTests.cs the category is LoginTests.
                runConfiguration.TestName = System.IO.Path.GetFileNameWithoutExtension(filePath);
                exitCode = NunitConsoleUtilities.RunNunitTest(runConfiguration);
            }
            else if (imageIndex == (int)TestTypes.Class)
            {
                //Single Test
                runConfiguration.TestType = NunitConsoleRunConfiguration.NunitOptions.Class.ToString();
                // The file text is parsed for its last namespace and its class name. Both must be
                // non-empty, or an ArgumentException is thrown before the runner starts.
                var fileContents = ReadFile(filePath);
                var testNamespace = NunitTestUtilities.GetLastTestNamspace(fileContents);
                var className = NunitTestUtilities.GetTestClassName(fileContents);
                var category = NunitTestUtilities.GetLastTestCategory(fileContents);
                if (string.IsNullOrEmpty(testNamespace))
                {
                    throw new ArgumentException("The file namespace was not found...");
                }

                if (string.IsNullOrEmpty(className))
                {
                    throw new ArgumentException("The file class name was not found...");
                }
                // The test name is namespace dot class, for example Shop.Tests.LoginTests.
                runConfiguration.TestName = string.Format("{0}.{1}", testNamespace, className);
                exitCode = NunitConsoleUtilities.RunNunitTest(runConfiguration);
            }
            else
            {
                // Any other index throws without running a test, but only after the Results folder
                // has been handled and WindowSize stored.
                throw new ArgumentException("Selected solution type was not found...");
            }
            //Return exitCode
            return exitCode;
        }
        /// <summary>
        /// Generates a new solution from the given values, then copies the builder configuration's
        /// fields back into the shared configuration. Later methods therefore read the project
        /// name, URL, credentials and solution path as they stand after generation.
        /// </summary>
        internal static void OnSolutionBuilder(
            SpiderConfiguration configuration,
            string applicationName,
            string applicationUrl,
            string solutionPath,
            string userId,
            string password)
        {
            var solutionBuilderConfiguration = new SolutionBuilderConfiguration();
            solutionBuilderConfiguration.ProjectName = applicationName;
            solutionBuilderConfiguration.Url = applicationUrl;
            solutionBuilderConfiguration.SolutionPath = solutionPath;
            solutionBuilderConfiguration.UserId = userId;
            solutionBuilderConfiguration.Password = password;
            SolutionBuilderGenerator.GenerateSolution(solutionBuilderConfiguration);
            configuration.ProjectName = solutionBuilderConfiguration.ProjectName;
            configuration.Url = solutionBuilderConfiguration.Url;
            configuration.UserId = solutionBuilderConfiguration.UserId;
            configuration.Password = solutionBuilderConfiguration.Password;
            configuration.SolutionPath = solutionBuilderConfiguration.SolutionPath;
            //Login
            if (!string.IsNullOrEmpty(configuration.UserId) && !string.IsNullOrEmpty(configuration.Password))
            {
                //UserId
                var userid = new SpiderConfigurationCommand();
                userid.Name = "UserId";
                userid.Locator = "//input[@type='text']";
                userid.Type = "WebTextBox";
                // The command values are the literal text $UserId and $Password, not the
                // credentials passed in; those are stored separately on the configuration above.
                userid.Value = "$UserId";
                configuration.AddCommand(userid);
                //Password
                var passwordCommand = new SpiderConfigurationCommand();
                passwordCommand.Name = "Password";
                passwordCommand.Locator = "//input[@type='password']";
                passwordCommand.Type = "WebTextBox";
                passwordCommand.Value = "$Password";
                configuration.AddCommand(passwordCommand);
                //Submit
                var submit = new SpiderConfigurationCommand();
                submit.Name = "Submit";
                // This matches any element whose type attribute is submit, so both input and
                // button elements qualify.
                submit.Locator = "//*[@type='submit']";
                submit.Type = "WebButton";
                submit.Value = "";
                configuration.AddCommand(submit);
            }
            //Save configuration file
            var filePath = System.IO.Path.Combine(configuration.SolutionPath, configuration.ProjectName + ".cfg");
            configuration.SaveXmlFile(filePath);
        }
        /// <summary>
        /// Collects each distinct control type name from the configuration and from every control
        /// on every repository page. The HashSet drops duplicates, but its enumeration order is not
        /// defined, so the order of the returned list is not guaranteed.
        /// </summary>
        internal static List<string> GetListOfCustomControls(SpiderConfiguration configuration, GenericObjectRepository objectRepository)
        {
            var list = new HashSet<string>();
            foreach (var control in configuration.GetListOfControls())
            {
                list.Add(control.Type);
            }
            foreach (var page in objectRepository.GetListOfPages())
            {
                foreach (var item in page.ListOfControls)
                {
                    list.Add(item.Type.ToString());
                }
            }
            return list.ToList();
        }
        /// <summary>
        /// Returns the whole file as one string; the using block closes the reader even when
        /// reading throws.
        /// </summary>
        internal static string ReadFile(string filePath)
        {
            string text = "";
            using (StreamReader outputFile = System.IO.File.OpenText(filePath))
            {
                text = outputFile.ReadToEnd();
            }
            return text;
        }
        public static ObjectRepositoryContainer GetRepositoryContainer(GenericObjectRepository objectRepository, string name, int imageIndex)
        {
            ObjectRepositoryContainer container = null;
            // Only the menu, component and page indices are looked up. Any other index
            // returns null.
            if (imageIndex == (int)RepositoryTypes.Menu)
            {
                container = objectRepository.GetMenu(name);
            }
            else if (imageIndex == (int)RepositoryTypes.Component)
            {
                container = objectRepository.GetComponent(name);
            }
            else if (imageIndex == (int)RepositoryTypes.Page)
            {
                container = objectRepository.GetPage(name);
            }
            return container;
        }
        public static void OnGenerateTestReport(SpiderConfiguration configuration)
        {
            var projectName = configuration.ProjectName;
            var fileName = "Nunit*.xml";
            // Results is where OnRunTest writes its Nunit*.xml files. It is created if missing so
            // the file searches below do not fail on an absent folder.
            var resultsDirectory = System.IO.Path.Combine(configuration.SolutionPath, "Results");
            if (!Directory.Exists(resultsDirectory))
            {
                Directory.CreateDirectory(resultsDirectory);
            }
            var parentPath = resultsDirectory;
            var outputPath = System.IO.Path.Combine(parentPath, "TestReport");
            var outputImagePath = System.IO.Path.Combine(outputPath, "Images");
            // TestReport is deleted and created again so each report starts from an empty folder,
            // with an Images subfolder inside it.
            if (Directory.Exists(outputPath))
            {
                Directory.Delete(outputPath, true);
            }
            if (!Directory.Exists(outputPath))
            {
                Directory.CreateDirectory(outputPath);
            }
            if (!Directory.Exists(outputImagePath))
            {
                Directory.CreateDirectory(outputImagePath);
            }
            // Copy images
            foreach (string image in Directory.GetFiles(parentPath, "*.png"))
            {
                // Only files directly in Results are copied. Replace maps each path into Images,
                // so C:\Work\Results\Step1.png becomes
                // C:\Work\Results\TestReport\Images\Step1.png, and an existing copy is
                // overwritten.
                File.Copy(image, image.Replace(parentPath, outputImagePath), true);
            }
            // Copy movies
            foreach (string image in Directory.GetFiles(parentPath, "*.wmv"))
            {
                File.Copy(image, image.Replace(parentPath, outputImagePath), true);
            }
            // Generate test project
            TestProject testProject = new TestProject();
            testProject.SetupDefaultMapOfCategorySortIds();
            // Report properties are read from Configuration.txt in the Results folder.
            testProject.SetupPropertiesByCommaSeparatedFile(parentPath + @"\Configuration.txt");
            testProject.IncludeOutput = true;
            testProject.IncludeStackTrace = false;
            testProject.IncludeMessage = true;
            testProject.IncludeNameSpaces = false;
            // Load Nunit test files
            foreach (string file in Directory.GetFiles(parentPath, fileName).OrderByDescending(d => new FileInfo(d).CreationTime).ToList())
            {
                // Files are loaded newest first by creation time, so the latest run's results are
                // added before older ones.
                testProject.LoadNUnitXmlFile(file);
            }
            // Create test report
            TestReportGenerator.CreateTestReportDocuments(testProject, projectName, outputPath);
        }

    }
}
