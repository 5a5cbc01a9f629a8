/*
 * Main window of a tool that explores a web application into an object repository, generates
 * page-object code and tests from it, then builds the solution, runs the tests and shows their
 * reports. One SpiderConfiguration and one GenericObjectRepository are held in fields and shared
 * by every handler; most commands run through RunJob, which puts the progress and result in the
 * status bar, turns an exception into a message box and refreshes the three explorers afterwards.
 * Edits to the repository or to the web controls are written to disk through SaveSolution, which
 * writes nothing while the configuration has no solution path. Selecting a node in an explorer
 * picks one of five views in the right panel through ShowView, which hides all the others.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using FenleLia.Properties;
using FenleLia.Utilities;
using Microsoft.VisualBasic;
using Renroria.ScriptBuilder.Generator;
using Renroria.Web.CodeGenerator;
using Renroria.Web.ObjectRepository;
using Renroria.Web.Spider;
using Renroria.Web.TestGenerator;

namespace FenleLia
{
    /// <summary>
    /// The main window. It holds the spider configuration of the open solution and its object
    /// repository, shows the explorers on the left and one view on the right, and runs every job
    /// of FrameworkManagerProject. The repository is saved beside the solution after each change.
    /// </summary>
    public class FrameworkManagerDlg : Form
    {
        /// <summary>
        /// Replaced as a whole by a new or opened solution; the explore and job handlers read the
        /// current value each time they run.
        /// </summary>
        private SpiderConfiguration configuration;
        /// <summary>
        /// Replaced by a new, empty repository on new solution, open solution and site exploration,
        /// so nothing may keep a reference to an older repository across those commands.
        /// </summary>
        private GenericObjectRepository objectRepository;
        /// <summary>
        /// The last repository folder index shown in the objects list; it is set only when a folder
        /// node is selected, and the list's Add command uses it to choose what kind of container to
        /// create.
        /// </summary>
        private int listRepositoryType;

        private MenuStrip menuStrip;
        private StatusStrip statusStrip;
        private ToolStripStatusLabel statusLabel;
        private SplitContainer splitContainer;
        private TabControl tabControl;
        private UserControlSolutionExplorer solutionExplorer;
        private UserControlRepositoryExplorer repositoryExplorer;
        private UserControlTestExplorer testExplorer;
        private UserControlContainerView containerView;
        private UserControlObjectsListView objectsListView;
        private UserControlSourceCode sourceCodeView;
        private UserControlWebBrowser webBrowserView;
        private UserControlListView webControlsView;

        /// <summary>
        /// The default configuration and empty repository are created before the controls, so the
        /// first UpdateExplorers in Load has objects to show.
        /// </summary>
        public FrameworkManagerDlg()
        {
            configuration = FrameworkManagerProject.CreateDefaultSpiderConfiguration();
            objectRepository = new GenericObjectRepository();
            InitializeComponent();
        }

        /// <summary>
        /// The licence the program was started with; a trial licence limits the number of page
        /// objects code is generated for.
        /// </summary>
        internal LicenseController License { get; set; }

        #region Solution

        /// <summary>
        /// The splash screen is shown modeless with this form as owner, so the explorers and
        /// greeting load while it is up.
        /// </summary>
        private void FrameworkManagerDlg_Load(object sender, EventArgs e)
        {
            splitContainer.SplitterDistance = 300;
            new SplashScreenDlg().Show(this);
            UpdateExplorers();
            ShowGreetings();
        }

        /// <summary>
        /// The dialog only gathers the input; nothing changes unless it closes with OK.
        /// </summary>
        private void OnNewSolution(object sender, EventArgs e)
        {
            var dlg = new SolutionBuilderDlg();
            if (dlg.ShowDialog(this) != DialogResult.OK)
                return;

            RunJob("New solution", () =>
            {
                // The solution is built on a separate configuration and only assigned once
                // OnSolutionBuilder returns, so if it throws, the open solution and its repository
                // stay as they were.
                var newConfiguration = FrameworkManagerProject.CreateDefaultSpiderConfiguration();
                FrameworkManagerProject.OnSolutionBuilder(newConfiguration, dlg.ApplicationName, dlg.ApplicationUrl, dlg.SolutionPath, dlg.UserId, dlg.Password);
                configuration = newConfiguration;
                objectRepository = new GenericObjectRepository();
                PrepareConfiguration();
                return "Solution created in " + configuration.SolutionPath;
            });
        }

        private void OnOpenSolution(object sender, EventArgs e)
        {
            var dlg = new OpenFileDialog { Filter = "Solution configuration (*.cfg)|*.cfg" };
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                RunJob("Open solution", () => OpenSolution(dlg.FileName));
            }
        }

        /// <summary>
        /// Loads a {Name}.cfg and the repository saved beside it.
        /// </summary>
        internal string OpenSolution(string fileName)
        {
            // Loading into a local first keeps the current configuration if the .cfg cannot be
            // read.
            var loaded = new SpiderConfiguration();
            loaded.LoadXmlFile(fileName);
            configuration = loaded;
            objectRepository = new GenericObjectRepository();
            // A solution without a saved repository file opens with an empty repository instead of
            // failing.
            if (File.Exists(configuration.GetObjectRepositoryPath()))
                objectRepository.LoadXmlFile(configuration.GetObjectRepositoryPath());
            PrepareConfiguration();
            return "Solution " + configuration.ProjectName + " opened";
        }

        private void OnSaveSolution(object sender, EventArgs e)
        {
            RunJob("Save", () =>
            {
                SaveSolution();
                return "Solution saved";
            });
        }

        /// <summary>
        /// Settings the .cfg does not carry: the spider keeps the repository file and takes
        /// screenshots.
        /// </summary>
        private void PrepareConfiguration()
        {
            configuration.EnableObjectRepositoryAsXmlFile = true;
            configuration.EnableScreenshots = true;
        }

        private void SaveSolution()
        {
            // Before a solution is created or opened there is nowhere to write, so every save is
            // skipped and changes stay in memory only.
            if (string.IsNullOrEmpty(configuration.SolutionPath))
                return;

            // The .cfg name comes from ProjectName, so OpenSolution on that same file reads back
            // what is written here.
            configuration.SaveXmlFile(Path.Combine(configuration.SolutionPath, configuration.ProjectName + ".cfg"));
            objectRepository.SaveXmlFile(configuration.GetObjectRepositoryPath());
        }

        #endregion

        #region Jobs

        private void OnExploreWebSite(object sender, EventArgs e)
        {
            RunJob("Explore web site", () =>
            {
                // Site exploration starts from an empty repository, so menus, components and pages
                // found by earlier runs are dropped before the spider fills it again.
                objectRepository = new GenericObjectRepository();
                configuration.SetupConfigurationWebSiteExplorer();
                new GenericSpider(configuration, objectRepository).Execute();
                SaveSolution();
                return string.Format("{0} menus, {1} components and {2} pages explored", objectRepository.GetNumberOfMenus(), objectRepository.GetNumberOfComponents(), objectRepository.GetNumberOfPages());
            });
        }

        private void OnExploreWebPage(object sender, EventArgs e)
        {
            RunJob("Explore web page", () =>
            {
                // Saving first writes the current .cfg and repository to disk before the spider
                // runs; afterwards the page found is added to the existing repository and saved
                // again.
                SaveSolution();
                configuration.SetupConfigurationWebPageExplorer(true);
                new GenericSpider(configuration, objectRepository).Execute();
                SaveSolution();
                return string.Format("{0} pages in the repository", objectRepository.GetNumberOfPages());
            });
        }

        private void OnRepositoryReport(object sender, EventArgs e)
        {
            RunJob("Repository report", () =>
            {
                SaveSolution();
                configuration.SetupConfigurationObjectRepositoryReport();
                new GenericSpider(configuration, objectRepository).Execute();
                // The report sits beside the repository file with its extension changed, for
                // example Repository.xml becomes Repository.html.
                string report = Path.ChangeExtension(configuration.GetObjectRepositoryPath(), ".html");
                ShowView(webBrowserView);
                webBrowserView.UpdateWebBrowserByURL(report);
                return "Repository report written to " + report;
            });
        }

        private void OnGenerateCode(object sender, EventArgs e)
        {
            RunJob("Generate code", () =>
            {
                // With no licence set the check is skipped; a trial licence over its page-object
                // limit ends the job with a message in the status bar instead of generating
                // anything.
                if (License != null && License.IsProductTypeTrial() && License.IsViolatingMaximumNumberOfPageObjects(objectRepository.GetNumberOfPageObjects()))
                    return "A trial licence generates code for few page objects only";

                SaveSolution();
                FrameworkManagerProject.OnCodeGeneration(configuration, objectRepository);
                return "Page objects generated in " + configuration.GetCodeGeneratorPath();
            });
        }

        private void OnGenerateTests(object sender, EventArgs e)
        {
            RunJob("Generate tests", () =>
            {
                SaveSolution();
                FrameworkManagerProject.OnTestGeneration(configuration, objectRepository);
                return "Tests generated in " + configuration.GetTestGeneratorPath();
            });
        }

        private void OnBuild(object sender, EventArgs e)
        {
            // The build's exit code is only reported; a non-zero code is not treated as a failure
            // here.
            RunJob("Build", () => "Build ended with exit code " + FrameworkManagerProject.OnBuild(configuration));
        }

        private void OnRunAllTests(object sender, EventArgs e)
        {
            // Index 1 is the project node kind, so the whole tests project is run.
            RunTests(1, configuration.GetTestGeneratorPath(), false);
        }

        private void OnTestReport(object sender, EventArgs e)
        {
            RunJob("Test report", () =>
            {
                // Writes the report from the results already on disk without building or running
                // anything.
                FrameworkManagerProject.OnGenerateTestReport(configuration);
                ShowTestReport();
                return "Test report written";
            });
        }

        /// <summary>
        /// Builds the solution, runs the tests of the node kind (1 project, 2 category, 3 class),
        /// then writes and shows the test report.
        /// </summary>
        private void RunTests(int imageIndex, string filePath, bool runTestsAsDebug)
        {
            RunJob("Run tests", () =>
            {
                // The solution is built first so the tests run against the latest generated code;
                // any non-zero exit code stops before running tests.
                int buildExitCode = FrameworkManagerProject.OnBuild(configuration);
                if (buildExitCode != 0)
                    return "Build ended with exit code " + buildExitCode + ", no tests run";

                int exitCode = FrameworkManagerProject.OnRunTest(configuration, imageIndex, filePath, runTestsAsDebug, configuration.WindowSize);
                FrameworkManagerProject.OnGenerateTestReport(configuration);
                ShowTestReport();
                return "Tests ended with exit code " + exitCode;
            });
        }

        private void ShowTestReport()
        {
            // The report path is fixed under the solution:
            // {SolutionPath}\Results\TestReport\Index.html.
            string report = Path.Combine(configuration.SolutionPath, "Results", "TestReport", "Index.html");
            // The test tree is refreshed before selecting the report, so a report created by this
            // run already has a node to select.
            testExplorer.UpdateTreeView(configuration);
            testExplorer.SelectNodeByTag(report);
            ShowView(webBrowserView);
            webBrowserView.UpdateWebBrowserByURL(report);
        }

        private void OnScriptBuilder(object sender, EventArgs e)
        {
            var project = new ScriptBuilderProject();
            // Loads the repository files from the page-object code project, not from the in-memory
            // repository.
            project.LoadObjectRepositoryFiles(configuration.GetCodeGeneratorPath());
            // The script starts where the login leaves the user: on the first page.
            var dlg = new ScriptBuilderDlg(project)
            {
                LandingPage = objectRepository.GetListOfPages().Select(page => page.Name).FirstOrDefault() ?? "",
                ScreenshotPath = configuration.GetScreenshotsPath(),
                ProjectPath = configuration.GetTestGeneratorPath()
            };
            // Nothing is written unless the script dialog closes with OK.
            if (dlg.ShowDialog(this) != DialogResult.OK)
                return;

            RunJob("Script builder", () => SaveScript(dlg));
        }

        /// <summary>
        /// Writes the script to {tests project}\{Category}\{ScriptName}.cs and lists it in the
        /// tests project.
        /// </summary>
        private string SaveScript(ScriptBuilderDlg dlg)
        {
            var scriptConfiguration = new ScriptBuilderConfiguration
            {
                Name = dlg.ScriptName,
                Description = dlg.Description,
                Identifier = dlg.Identifier,
                Category = dlg.Category,
                ObjectRepositoryNameSpace = Path.GetFileName(configuration.GetCodeGeneratorPath()),
                ObjectRepositoryTestsNameSpace = Path.GetFileName(configuration.GetTestGeneratorPath()),
                SolutionName = configuration.ProjectName,
                SolutionSubName = configuration.SubProjectName
            };
            scriptConfiguration.ListOfActionwords.AddRange(dlg.ListOfActionwords);

            string directory = Path.Combine(dlg.ProjectPath, dlg.Category);
            // The category folder is created when missing and left alone when it exists.
            Directory.CreateDirectory(directory);
            string fileName = Path.Combine(directory, dlg.ScriptName + ".cs");
            // An existing script with the same name and category is overwritten.
            File.WriteAllLines(fileName, ScriptBuilderGenerator.GenerateTestScriptCodeLines(scriptConfiguration));
            // Registers the new .cs file in the tests project so that it is compiled.
            VisualStudioUtilities.AddSourceFilesInProject(configuration.GetTestGeneratorPath());
            return "Script written to " + fileName;
        }

        /// <summary>
        /// Runs a job with the wait cursor, refreshes the explorers and shows its result in the
        /// status bar; an error is shown in a message box.
        /// </summary>
        private void RunJob(string name, Func<string> job)
        {
            // The job runs on the UI thread, so the wait cursor and the forced repaint of the
            // status strip are the only feedback until it returns.
            Cursor = Cursors.WaitCursor;
            statusLabel.Text = name + "...";
            statusStrip.Update();
            try
            {
                // A job reports success by returning the text to show; returning early with a
                // message ends it the same way.
                string result = job();
                statusLabel.Text = name + ": " + result;
            }
            catch (Exception ex)
            {
                statusLabel.Text = name + " failed";
                MessageBox.Show(this, name + " failed...\n" + ex.Message, Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                // The cursor is restored and the explorers refreshed whether the job succeeded or
                // threw, so the trees match whatever the job changed before failing.
                Cursor = Cursors.Default;
                UpdateExplorers();
            }
        }

        #endregion

        #region Views

        private void UpdateExplorers()
        {
            // The title shows only the application name until the configuration has a project
            // name, then "name - project".
            Text = Resources.ApplicationName + (string.IsNullOrEmpty(configuration.ProjectName) ? "" : " - " + configuration.ProjectName);
            solutionExplorer.UpdateTreeView(configuration);
            repositoryExplorer.UpdateTreeView(configuration, objectRepository);
            testExplorer.UpdateTreeView(configuration);
        }

        private void ShowView(Control view)
        {
            // All five views share the right panel docked to fill it, so showing one means hiding
            // every other control there.
            foreach (Control control in splitContainer.Panel2.Controls)
                control.Visible = control == view;
        }

        private void ShowGreetings()
        {
            ShowView(webBrowserView);
            webBrowserView.UpdateWebBrowserByText(HtmlReportGenerator.GenerateListOfLinesGreetings());
        }

        #endregion

        #region Repository explorer and objects list

        private void RepositoryExplorer_OnAfterSelect()
        {
            // The node's image index is its kind: the report node, a folder, or from Menu upward a
            // single menu, component or page.
            int imageIndex = repositoryExplorer.GetSelectedNodeImageIndex();
            string name = repositoryExplorer.GetSelectedNodeText();

            if (imageIndex == (int)RepositoryTypes.Report)
            {
                ShowView(webBrowserView);
                webBrowserView.UpdateWebBrowserByText(HtmlReportGenerator.GenerateListOfLinesRepositoryReport(objectRepository, configuration.ProjectName));
            }
            else if (imageIndex >= (int)RepositoryTypes.Menu)
            {
                ShowContainer(name, imageIndex);
            }
            else if (imageIndex >= 0)
            {
                listRepositoryType = imageIndex;
                ShowView(objectsListView);
                objectsListView.UpdateListViewByRepository(objectRepository, imageIndex);
            }
        }

        private void ShowContainer(string name, int imageIndex)
        {
            ShowView(containerView);
            containerView.UpdateView(FrameworkManagerProject.GetRepositoryContainer(objectRepository, name, imageIndex), configuration);
        }

        private void RepositoryExplorer_OnAdd()
        {
            AddContainer(repositoryExplorer.GetSelectedNodeImageIndex());
        }

        private void RepositoryExplorer_OnEdit()
        {
            EditContainer(repositoryExplorer.GetSelectedNodeText(), repositoryExplorer.GetSelectedNodeImageIndex());
        }

        private void RepositoryExplorer_OnDelete()
        {
            DeleteContainer(repositoryExplorer.GetSelectedNodeText(), repositoryExplorer.GetSelectedNodeImageIndex());
        }

        private void RepositoryExplorer_OnClearAll()
        {
            if (MessageBox.Show(this, "Do you want to remove every menu, component and page of the repository?", Resources.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                return;

            // Replacing the whole project empties the repository at once; the empty repository is
            // then saved over the file on disk.
            objectRepository.project = new ObjectRepositoryProject();
            SaveSolution();
            UpdateExplorers();
        }

        private void ObjectsListView_OnAdd()
        {
            AddContainer(listRepositoryType);
        }

        private void ObjectsListView_OnEdit()
        {
            // Only the first selected row is used, and nothing happens when no row is selected;
            // the row's image index tells which kind of container it is.
            ListViewItem item = objectsListView.ListViewCtrl.SelectedItems.Cast<ListViewItem>().FirstOrDefault();
            if (item != null)
                EditContainer(item.Text, item.ImageIndex);
        }

        private void ObjectsListView_OnDelete()
        {
            ListViewItem item = objectsListView.ListViewCtrl.SelectedItems.Cast<ListViewItem>().FirstOrDefault();
            if (item != null)
                DeleteContainer(item.Text, item.ImageIndex);
        }

        /// <summary>
        /// Adds a menu, component or page; the folder index (2-4) tells which.
        /// </summary>
        private void AddContainer(int folderIndex)
        {
            var dlg = CreateContainerDlg(folderIndex);
            if (dlg.ShowDialog(this) != DialogResult.OK)
                return;

            // Any folder index other than Menus or Components creates a page.
            ObjectRepositoryContainer container;
            if (folderIndex == (int)RepositoryTypes.Menus)
            {
                container = new ObjectRepositoryMenu();
                objectRepository.AddMenu((ObjectRepositoryMenu)container);
            }
            else if (folderIndex == (int)RepositoryTypes.Components)
            {
                container = new ObjectRepositoryComponent();
                objectRepository.AddComponent((ObjectRepositoryComponent)container);
            }
            else
            {
                container = new ObjectRepositoryPage();
                objectRepository.AddPage((ObjectRepositoryPage)container);
            }

            // The container is already added to the repository, so the name and data are filled in
            // on the repository's own object.
            container.Name = dlg.ContainerName;
            WriteBack(dlg, container);
            AfterRepositoryChange(container.Name);
        }

        /// <summary>
        /// Edits a menu, component or page (5-7); a new name renames it through the spider, which
        /// moves a page's screenshot as well.
        /// </summary>
        private void EditContainer(string name, int imageIndex)
        {
            ObjectRepositoryContainer container = FrameworkManagerProject.GetRepositoryContainer(objectRepository, name, imageIndex);
            // A name not found for that kind leaves the repository unchanged and shows no dialog.
            if (container == null)
                return;

            var dlg = CreateContainerDlg(imageIndex);
            dlg.ContainerName = container.Name;
            dlg.IdentifierTitle = container.IdentifierTitle;
            dlg.IdentifierLocation = container.IdentifierLocation;
            dlg.IdentifierLocator = container.IdentifierLocator;
            dlg.ListOfControls.AddRange(container.ListOfControls);
            var menu = container as ObjectRepositoryMenu;
            if (menu != null)
                dlg.ListOfMenuMethods.AddRange(menu.ListOfMenuMethods);

            if (dlg.ShowDialog(this) != DialogResult.OK)
                return;

            // WriteBack does not touch the name; the new name is applied only through the spider
            // below, keyed by the dialog's original name.
            WriteBack(dlg, container);

            if (dlg.ContainerName != dlg.OriginalContainerName)
            {
                var spider = new GenericSpider(configuration, objectRepository);
                // Any image index other than Menu or Component is renamed as a page.
                if (imageIndex == (int)RepositoryTypes.Menu)
                    spider.RenameMenu(dlg.OriginalContainerName, dlg.ContainerName);
                else if (imageIndex == (int)RepositoryTypes.Component)
                    spider.RenameComponent(dlg.OriginalContainerName, dlg.ContainerName);
                else
                    spider.RenamePage(dlg.OriginalContainerName, dlg.ContainerName);
            }

            AfterRepositoryChange(dlg.ContainerName);
        }

        private void DeleteContainer(string name, int imageIndex)
        {
            // Folders and the report node sit below Menu and cannot be deleted.
            if (imageIndex < (int)RepositoryTypes.Menu)
                return;

            if (MessageBox.Show(this, "Do you want to delete '" + name + "'?", Resources.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                return;

            var spider = new GenericSpider(configuration, objectRepository);
            // Removal goes through the spider, and any index other than Menu or Component removes
            // a page.
            if (imageIndex == (int)RepositoryTypes.Menu)
                spider.RemoveMenu(name);
            else if (imageIndex == (int)RepositoryTypes.Component)
                spider.RemoveComponent(name);
            else
                spider.RemovePage(name);

            // Nothing remains to select after a delete, so no node is selected.
            AfterRepositoryChange(null);
        }

        /// <summary>
        /// Each dialog gets the repository and the custom controls of the current configuration, so
        /// it always reflects the open solution.
        /// </summary>
        private ObjectRepositoryContainerDlg CreateContainerDlg(int containerType)
        {
            return new ObjectRepositoryContainerDlg(objectRepository)
            {
                ContainerType = containerType,
                ListOfCustomControls = FrameworkManagerProject.GetListOfCustomControls(configuration, objectRepository)
            };
        }

        /// <summary>
        /// The control and menu-method lists are cleared and refilled, so the container ends up
        /// with exactly the dialog's lists; the menu methods apply to menus only.
        /// </summary>
        private static void WriteBack(ObjectRepositoryContainerDlg dlg, ObjectRepositoryContainer container)
        {
            container.IdentifierTitle = dlg.IdentifierTitle;
            container.IdentifierLocation = dlg.IdentifierLocation;
            container.IdentifierLocator = dlg.IdentifierLocator;
            container.ListOfControls.Clear();
            container.ListOfControls.AddRange(dlg.ListOfControls);
            var menu = container as ObjectRepositoryMenu;
            if (menu != null)
            {
                menu.ListOfMenuMethods.Clear();
                menu.ListOfMenuMethods.AddRange(dlg.ListOfMenuMethods);
            }
        }

        /// <summary>
        /// Index 1 is the Repository tab, the second tab added in InitializeComponent; the changed
        /// container is selected by its name in that tree.
        /// </summary>
        private void AfterRepositoryChange(string selectedName)
        {
            SaveSolution();
            UpdateExplorers();
            tabControl.SelectedIndex = 1;
            if (selectedName != null)
                repositoryExplorer.SelectNodeByKey(selectedName);
        }

        #endregion

        #region Solution explorer

        private void SolutionExplorer_OnAfterSelect()
        {
            int imageIndex = solutionExplorer.GetSelectedNodeImageIndex();
            // The node's tag is the file or directory path it stands for.
            string path = solutionExplorer.GetSelectedNodeTag();

            if (imageIndex == (int)SolutionTypes.Class)
            {
                ShowView(sourceCodeView);
                sourceCodeView.LoadFile(path);
            }
            else if (imageIndex == (int)SolutionTypes.Project || imageIndex == (int)SolutionTypes.Folder)
            {
                ShowView(objectsListView);
                objectsListView.UpdateListViewByDirectory(path);
            }
            else
            {
                ShowGreetings();
            }
        }

        private void SolutionExplorer_OnOpenVisualStudio()
        {
            // The .sln path is built the same way as the .cfg name:
            // {SolutionPath}\{ProjectName}.sln.
            StartHostProgram("devenv.exe", Path.Combine(configuration.SolutionPath, configuration.ProjectName + ".sln"));
        }

        private void SolutionExplorer_OnOpenFileExplorer()
        {
            StartHostProgram("explorer.exe", configuration.SolutionPath);
        }

        private void StartHostProgram(string program, string argument)
        {
            RunJob("Open", () =>
            {
                // The argument is quoted so a path containing spaces reaches the program as a
                // single argument; a start failure is shown by RunJob.
                Process.Start(new ProcessStartInfo(program, "\"" + argument + "\"") { UseShellExecute = false });
                return argument + " opened with " + program;
            });
        }

        /// <summary>
        /// Creates Extensions\{Class}.cs beside the selected class, a partial class that generation
        /// never overwrites, and lists it in the project.
        /// </summary>
        private void SolutionExplorer_OnCreateExtensionClass()
        {
            // The selected file decides which project the extension class goes into, and the class
            // takes the file's name without its extension.
            string file = solutionExplorer.GetSelectedNodeTag();
            string name = Path.GetFileNameWithoutExtension(file);
            bool isTest = IsTestFile(file);
            string projectPath = isTest ? configuration.GetTestGeneratorPath() : configuration.GetCodeGeneratorPath();
            // The extension file is placed in the extension folder at the root of that project.
            string extensionFile = Path.Combine(projectPath, TestCodeGenerator.ExtensionDirectory, name + ".cs");

            RunJob("Create extension class", () =>
            {
                // An existing extension class is never overwritten.
                if (File.Exists(extensionFile))
                    return extensionFile + " exists already";

                Directory.CreateDirectory(Path.GetDirectoryName(extensionFile));
                if (isTest)
                    new GenericTestGenerator(objectRepository, configuration.GetTestGeneratorConfiguration()).CreateExtensionClassFile(extensionFile, name);
                else
                    new GenericCodeGenerator(objectRepository, configuration.GetCodeGeneratorConfiguration()).CreateExtensionClassFile(extensionFile, name);
                // Registers the new file in its project so that it is compiled.
                VisualStudioUtilities.AddSourceFilesInProject(projectPath);
                return "Extension class " + name + " created";
            });
            // This runs after RunJob has refreshed the explorers, so the new file already has a
            // node.
            solutionExplorer.SelectNodeByTag(extensionFile);
        }

        /// <summary>
        /// Adds a method stub to the selected extension class; the method is asked for as a
        /// signature such as "AddToCart(string product, int count)".
        /// </summary>
        private void SolutionExplorer_OnCreateExtensionMethod()
        {
            string file = solutionExplorer.GetSelectedNodeTag();
            // When the input box is cancelled the signature is empty, IndexOf returns -1 and the
            // method returns without changes.
            string signature = Interaction.InputBox("Method signature, for example AddToCart(string product, int count)", Resources.ApplicationName, "");
            int index = signature.IndexOf('(');
            // An index of 0 means an empty method name; a signature without a closing parenthesis
            // is also rejected.
            if (index <= 0 || !signature.EndsWith(")"))
                return;

            string name = signature.Substring(0, index).Trim();
            // For "AddToCart(string product, int count)" the parenthesis is at 9 and the length is
            // 36, so Substring(10, 25) gives "string product, int count"; "Run()" gives an empty
            // parameter list.
            string parameters = signature.Substring(index + 1, signature.Length - index - 2).Trim();
            RunJob("Create extension method", () =>
            {
                if (IsTestFile(file))
                    new GenericTestGenerator(objectRepository, configuration.GetTestGeneratorConfiguration()).CreateExtensionClassMethod(file, name, null, parameters);
                else
                    new GenericCodeGenerator(objectRepository, configuration.GetCodeGeneratorConfiguration()).CreateExtensionClassMethod(file, name, null, parameters, objectRepository.IsPageObjectAdded(Path.GetFileNameWithoutExtension(file)));
                return "Extension method " + name + " created";
            });
            solutionExplorer.SelectNodeByTag(file);
        }

        private bool IsTestFile(string file)
        {
            // The separator is added so that a sibling folder sharing the prefix, such as
            // C:\Sol\Shop.TestsOld for C:\Sol\Shop.Tests, is not taken for the tests project.
            return file.StartsWith(configuration.GetTestGeneratorPath() + Path.DirectorySeparatorChar);
        }

        #endregion

        #region Test explorer

        private void TestExplorer_OnAfterSelect()
        {
            int imageIndex = testExplorer.GetSelectedNodeImageIndex();
            string path = testExplorer.GetSelectedNodeTag();

            // Class nodes show their source, project and category nodes list their folder, result
            // nodes open their report, and any other node shows the greeting.
            if (imageIndex == (int)TestTypes.Class)
            {
                ShowView(sourceCodeView);
                sourceCodeView.LoadFile(path);
            }
            else if (imageIndex == (int)TestTypes.Project || imageIndex == (int)TestTypes.Category)
            {
                ShowView(objectsListView);
                objectsListView.UpdateListViewByTestDirectory(path);
            }
            else if (imageIndex == (int)TestTypes.Results)
            {
                ShowView(webBrowserView);
                webBrowserView.UpdateWebBrowserByURL(path);
            }
            else
            {
                ShowGreetings();
            }
        }

        private void TestExplorer_OnRunTests()
        {
            // The node's kind and path tell RunTests what to run, from the whole project down to
            // one class.
            RunTests(testExplorer.GetSelectedNodeImageIndex(), testExplorer.GetSelectedNodeTag(), false);
        }

        private void TestExplorer_OnRunTestsAsDebug()
        {
            RunTests(testExplorer.GetSelectedNodeImageIndex(), testExplorer.GetSelectedNodeTag(), true);
        }

        private void TestExplorer_OnClearTestResults()
        {
            if (MessageBox.Show(this, "Do you want to clear the test results?", Resources.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                return;

            RunJob("Clear results", () =>
            {
                // The whole Results folder is removed recursively, reports included; a missing
                // folder is not an error.
                string results = Path.Combine(configuration.SolutionPath, "Results");
                if (Directory.Exists(results))
                    Directory.Delete(results, true);
                ShowGreetings();
                return "Test results cleared";
            });
        }

        /// <summary>
        /// The file manager opens the report in the desktop browser.
        /// </summary>
        private void TestExplorer_OnOpenTestResultsInBrowser()
        {
            // The node's tag is the path of the report file.
            StartHostProgram("explorer.exe", testExplorer.GetSelectedNodeTag());
        }

        #endregion

        #region Web controls

        /// <summary>
        /// Lists the web controls of the configuration: type, locator and attributes.
        /// </summary>
        private void OnWebControls(object sender, EventArgs e)
        {
            // The columns are rebuilt on every call, so the list can be refreshed this way after
            // each change.
            ListView list = webControlsView.ListViewCtrl;
            list.Items.Clear();
            list.Columns.Clear();
            list.Columns.Add("Type", 150, HorizontalAlignment.Left);
            list.Columns.Add("Locator", 400, HorizontalAlignment.Left);
            list.Columns.Add("Attributes", 200, HorizontalAlignment.Left);
            foreach (SpiderConfigurationControl control in configuration.GetListOfControls())
            {
                // Each row keeps its configuration control in Tag, so editing and reordering work
                // on those objects rather than on the row text.
                var item = new ListViewItem(new[] { control.Type, control.Locator, control.Attribute }) { Tag = control };
                list.Items.Add(item);
            }
            ShowView(webControlsView);
        }

        private void WebControls_OnAdd()
        {
            var dlg = new ConfigurationControlDlg();
            if (dlg.ShowDialog(this) != DialogResult.OK)
                return;

            // The new control is added through the configuration and then saved together with the
            // solution.
            configuration.AddWebControl(new SpiderConfigurationControl { Type = dlg.ControlType, Locator = dlg.ControlLocator, Attribute = dlg.ControlAttributes });
            AfterWebControlsChange();
        }

        private void WebControls_OnEdit()
        {
            // The control is taken from the Tag of the first selected row, and the dialog's values
            // are written onto that object.
            var control = (SpiderConfigurationControl)webControlsView.ListViewCtrl.SelectedItems[0].Tag;
            var dlg = new ConfigurationControlDlg { ControlType = control.Type, ControlLocator = control.Locator, ControlAttributes = control.Attribute };
            if (dlg.ShowDialog(this) != DialogResult.OK)
                return;

            control.Type = dlg.ControlType;
            control.Locator = dlg.ControlLocator;
            control.Attribute = dlg.ControlAttributes;
            AfterWebControlsChange();
        }

        /// <summary>
        /// After a delete or a move the configuration takes the order of the rows that remain.
        /// </summary>
        private void WebControls_OnSort()
        {
            // The configuration's control list is cleared and refilled in the order of the rows
            // still in the view, so rows removed from the view leave the configuration too.
            List<SpiderConfigurationControl> controls = configuration.GetListOfControls();
            controls.Clear();
            controls.AddRange(webControlsView.ListViewCtrl.Items.Cast<ListViewItem>().Select(item => (SpiderConfigurationControl)item.Tag));
            AfterWebControlsChange();
        }

        /// <summary>
        /// Saving comes first, then the list is rebuilt from the configuration so it shows what was
        /// saved.
        /// </summary>
        private void AfterWebControlsChange()
        {
            SaveSolution();
            OnWebControls(this, EventArgs.Empty);
        }

        #endregion

        /// <summary>
        /// Builds the menus with each item bound to its handler, adds the Solution, Repository and
        /// Tests tabs in that order (so the Repository tab is index 1), places the five views in
        /// the right panel hidden until ShowView picks one, and subscribes the handlers to the
        /// explorer and list events.
        /// </summary>
        private void InitializeComponent()
        {
            this.menuStrip = new MenuStrip();
            this.statusStrip = new StatusStrip();
            this.statusLabel = new ToolStripStatusLabel();
            this.splitContainer = new SplitContainer();
            this.tabControl = new TabControl();
            this.solutionExplorer = new UserControlSolutionExplorer();
            this.repositoryExplorer = new UserControlRepositoryExplorer();
            this.testExplorer = new UserControlTestExplorer();
            this.containerView = new UserControlContainerView();
            this.objectsListView = new UserControlObjectsListView();
            this.sourceCodeView = new UserControlSourceCode();
            this.webBrowserView = new UserControlWebBrowser();
            this.webControlsView = new UserControlListView();
            this.SuspendLayout();
            // 
            // menuStrip
            // 
            this.menuStrip.Items.AddRange(new ToolStripItem[] {
                CreateMenu("&File",
                    CreateMenuItem("&New Solution...", OnNewSolution),
                    CreateMenuItem("&Open Solution...", OnOpenSolution),
                    CreateMenuItem("&Save", OnSaveSolution),
                    CreateMenuItem("E&xit", (sender, e) => Close())),
                CreateMenu("&Explore",
                    CreateMenuItem("Explore Web &Site", OnExploreWebSite),
                    CreateMenuItem("Explore Web &Page", OnExploreWebPage),
                    CreateMenuItem("&Repository Report", OnRepositoryReport),
                    CreateMenuItem("&Web Controls", OnWebControls)),
                CreateMenu("&Generate",
                    CreateMenuItem("Generate &Code", OnGenerateCode),
                    CreateMenuItem("Generate &Tests", OnGenerateTests),
                    CreateMenuItem("&Script Builder...", OnScriptBuilder)),
                CreateMenu("&Test",
                    CreateMenuItem("&Build", OnBuild),
                    CreateMenuItem("&Run Tests", OnRunAllTests),
                    CreateMenuItem("Test &Report", OnTestReport))});
            this.menuStrip.Name = "menuStrip";
            // 
            // statusStrip
            // 
            this.statusLabel.Name = "statusLabel";
            this.statusLabel.Text = "Ready";
            this.statusStrip.Items.Add(this.statusLabel);
            this.statusStrip.Name = "statusStrip";
            // 
            // tabControl
            // 
            this.tabControl.Dock = DockStyle.Fill;
            this.tabControl.Name = "tabControl";
            AddTab("Solution", this.solutionExplorer);
            AddTab("Repository", this.repositoryExplorer);
            AddTab("Tests", this.testExplorer);
            // 
            // splitContainer
            // 
            this.splitContainer.Dock = DockStyle.Fill;
            this.splitContainer.Name = "splitContainer";
            this.splitContainer.Panel1.Controls.Add(this.tabControl);
            foreach (Control view in new Control[] { this.containerView, this.objectsListView, this.sourceCodeView, this.webBrowserView, this.webControlsView })
            {
                view.Dock = DockStyle.Fill;
                view.Visible = false;
                this.splitContainer.Panel2.Controls.Add(view);
            }
            // 
            // pane events
            // 
            this.solutionExplorer.OnAfterSelectTreeViewItem += SolutionExplorer_OnAfterSelect;
            this.solutionExplorer.OnOpenVisualStudioTreeViewItem += SolutionExplorer_OnOpenVisualStudio;
            this.solutionExplorer.OnOpenFileExplorerTreeViewItem += SolutionExplorer_OnOpenFileExplorer;
            this.solutionExplorer.OnCreateExtensionClassTreeViewItem += SolutionExplorer_OnCreateExtensionClass;
            this.solutionExplorer.OnCreateExtensionMethodTreeViewItem += SolutionExplorer_OnCreateExtensionMethod;
            this.repositoryExplorer.OnAfterSelectTreeViewItem += RepositoryExplorer_OnAfterSelect;
            this.repositoryExplorer.OnAddTreeViewItem += RepositoryExplorer_OnAdd;
            this.repositoryExplorer.OnEditTreeViewItem += RepositoryExplorer_OnEdit;
            this.repositoryExplorer.OnDeleteTreeViewItem += RepositoryExplorer_OnDelete;
            this.repositoryExplorer.OnClearAllTreeViewItem += RepositoryExplorer_OnClearAll;
            this.testExplorer.OnAfterSelectTreeViewItem += TestExplorer_OnAfterSelect;
            this.testExplorer.OnRunTestsTreeViewItem += TestExplorer_OnRunTests;
            this.testExplorer.OnRunTestsAsDebugTreeViewItem += TestExplorer_OnRunTestsAsDebug;
            this.testExplorer.OnClearTestResultsTreeViewItem += TestExplorer_OnClearTestResults;
            this.testExplorer.OnOpenTestResultsInBrowserTreeViewItem += TestExplorer_OnOpenTestResultsInBrowser;
            this.objectsListView.OnAddListViewItem += ObjectsListView_OnAdd;
            this.objectsListView.OnEditListViewItem += ObjectsListView_OnEdit;
            this.objectsListView.OnDeleteListViewItem += ObjectsListView_OnDelete;
            this.webControlsView.OnAddListViewItem += WebControls_OnAdd;
            this.webControlsView.OnEditListViewItem += WebControls_OnEdit;
            this.webControlsView.OnSortListViewItem += WebControls_OnSort;
            // 
            // FrameworkManagerDlg
            // 
            this.ClientSize = new Size(1200, 760);
            this.Controls.Add(this.splitContainer);
            this.Controls.Add(this.statusStrip);
            this.Controls.Add(this.menuStrip);
            this.MainMenuStrip = this.menuStrip;
            this.Name = "FrameworkManagerDlg";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = Resources.ApplicationName;
            this.Load += new EventHandler(this.FrameworkManagerDlg_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Each menu item is added to the drop-down in the order given.
        /// </summary>
        private static ToolStripMenuItem CreateMenu(string text, params ToolStripItem[] items)
        {
            var menu = new ToolStripMenuItem(text);
            menu.DropDownItems.AddRange(items);
            return menu;
        }

        /// <summary>
        /// The item has no image, only its text and click handler.
        /// </summary>
        private static ToolStripMenuItem CreateMenuItem(string text, EventHandler onClick)
        {
            return new ToolStripMenuItem(text, null, onClick);
        }

        /// <summary>
        /// The explorer fills its tab page, and tabs are numbered in the order this method is
        /// called.
        /// </summary>
        private void AddTab(string text, Control explorer)
        {
            explorer.Dock = DockStyle.Fill;
            var page = new TabPage(text);
            page.Controls.Add(explorer);
            this.tabControl.TabPages.Add(page);
        }
    }
}
