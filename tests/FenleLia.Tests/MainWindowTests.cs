/*
 * Drives the WinForms program itself. One test starts its entry point and expects the licence
 * status with no main window. The other opens the main window and walks a whole job through it
 * against a local test site: new solution, exploring, repository editing, code and test
 * generation, script building, and finally a test run and its report. Dialogs are filled by the
 * lambdas passed to Answer, which are set up before the call that opens them, and message box
 * texts are gathered in a list that is checked at the end.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using Xunit;

namespace FenleLia.Tests
{
    public class MainWindowTests
    {
        [Fact]
        public void WithoutALicenceKeyTheProgramShowsTheLicenceStatusAndEnds()
        {
            var messages = new List<string>();
            bool mainWindowOpened = false;
            Ui.Run(() =>
            {
                using (var ui = new Ui().AnswerMessageBox("OK", messages))
                {
                    // Main is static and non-public, so it is found by reflection. Invoking it
                    // with null arguments needs Main to take no parameters, and the open forms are
                    // checked after it returns.
                    typeof(FrameworkManagerDlg).Assembly.GetType("FenleLia.Program").GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, null);
                    mainWindowOpened = Application.OpenForms.OfType<FrameworkManagerDlg>().Any();
                }
            });

            // Exactly one message is expected, and it must carry the licence status.
            Assert.Contains("No licence key is registered.", messages.Single());
            Assert.False(mainWindowOpened);
        }

        [Fact]
        public void TheMainWindowRunsTheJobsThroughItsPanesAndDialogs()
        {
            using (var site = new TestSite())
            {
                // A new temporary folder for the solution. The solution itself lands in
                // the-shop-framework beneath it, and later paths are built on that.
                string directory = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
                Directory.CreateDirectory(directory);
                string solution = Path.Combine(directory, "the-shop-framework");
                var messages = new List<string>();
                Ui.Run(() =>
                {
                    using (var ui = new Ui())
                    {
                        var window = new FrameworkManagerDlg();
                        window.Show();
                        Application.DoEvents();
                        var repositoryExplorer = Ui.Field<UserControlRepositoryExplorer>(window, "repositoryExplorer");
                        var testExplorer = Ui.Field<UserControlTestExplorer>(window, "testExplorer");

                        // New solution, then open it again.
                        ui.Answer<SolutionBuilderDlg>(dlg =>
                        {
                            // Controls are named by strings, which the compiler does not check, so
                            // renaming a dialog member listed here is caught only when this test
                            // runs.
                            Ui.Field<TextBox>(dlg, "_applicationNameTextBox").Text = "Shop";
                            Ui.Field<TextBox>(dlg, "_applicationUrlTextBox").Text = site.Url + "login.html";
                            Ui.Field<TextBox>(dlg, "_userIdTextBox").Text = "user";
                            Ui.Field<TextBox>(dlg, "_passwordTextBox").Text = "secret";
                            Ui.Field<TextBox>(dlg, "_solutionDirectoryTextBox").Text = directory;
                            Ui.Click(dlg, "_okButton");
                        });
                        // Handlers are called directly with a null sender and empty arguments
                        // instead of through menu clicks. The solution is then opened again from
                        // its Shop.cfg.
                        Ui.Call(window, "OnNewSolution", null, EventArgs.Empty);
                        window.OpenSolution(Path.Combine(solution, "Shop.cfg"));

                        // Explore, then look at a page in the container view.
                        Ui.Call(window, "OnExploreWebSite", null, EventArgs.Empty);
                        // ContactContactPage is the name the exploration is expected to give the
                        // site's contact page. Selecting it must show that page in the container
                        // view with a .png image.
                        repositoryExplorer.SelectNodeByKey("ContactContactPage");
                        var containerView = Ui.Field<UserControlContainerView>(window, "containerView");
                        Assert.True(containerView.Visible);
                        Assert.Equal("ContactContactPage", containerView.ContainerName);
                        Assert.EndsWith("ContactContactPage.png", Ui.Field<PictureBox>(containerView, "pictureBox").ImageLocation);
                        Assert.Contains("MainMenu", Nodes(Ui.Field<TreeView>(repositoryExplorer, "treeViewCtrl")));

                        // Ignore the email box of the page through the container and control dialogs.
                        ui.Answer<ObjectRepositoryContainerDlg>(dlg =>
                        {
                            // Selecting the Email row and calling the edit action opens the
                            // control dialog answered next; OK then closes the container dialog.
                            Ui.Field<UserControlListView>(dlg, "listViewCtrlControls").ListViewCtrl.Items.Cast<ListViewItem>().Single(item => item.Text == "Email").Selected = true;
                            Ui.Call(dlg, "ListViewControlsEditAction");
                            Ui.Click(dlg, "btnOK");
                        }).Answer<ObjectRepositoryControlDlg>(dlg =>
                        {
                            Ui.Field<CheckBox>(dlg, "chkIgnored").Checked = true;
                            Ui.Click(dlg, "btnOK");
                        });
                        Ui.Call(repositoryExplorer, "RepositoryContextMenuEdit_Click", null, EventArgs.Empty);
                        // The repository file is read back from disk, so the asserts see what was
                        // saved. ToDictionary would throw if the page had two controls with one
                        // name.
                        var controls = XDocument.Load(Path.Combine(solution, "ObjectRepository.xml")).Descendants("Page").Single(p => (string)p.Attribute("name") == "ContactContactPage").Descendants("Control").ToDictionary(c => (string)c.Attribute("name"));
                        Assert.Equal("True", (string)controls["Email"].Attribute("ignore"));
                        // What the dialog does not show stays, on the edited row and on the others.
                        Assert.Equal("20", (string)controls["Email"].Attribute("maxlength"));
                        Assert.Equal("Order;Delivery", (string)controls["Topic"].Attribute("options"));

                        // A page with an invalid name is refused and its dialog stays open.
                        bool stillOpen = false;
                        // With the Pages node selected, Add opens a container dialog. The name Bad
                        // Name has a space, so OK brings a message box and the same kind of dialog
                        // is expected again, where Cancel ends it.
                        repositoryExplorer.SelectNodeByKey("Pages");
                        ui.Answer<ObjectRepositoryContainerDlg>(dlg =>
                        {
                            Ui.Field<TextBox>(dlg, "txtName").Text = "Bad Name";
                            Ui.Click(dlg, "btnOK");
                        }).AnswerMessageBox("OK", messages).Answer<ObjectRepositoryContainerDlg>(dlg =>
                        {
                            stillOpen = true;
                            Ui.Click(dlg, "btnCancel");
                        });
                        Ui.Call(repositoryExplorer, "RepositoryContextMenuAdd_Click", null, EventArgs.Empty);
                        Assert.True(stillOpen);

                        // A web control of the configuration, kept in the .cfg.
                        Ui.Call(window, "OnWebControls", null, EventArgs.Empty);
                        ui.Answer<ConfigurationControlDlg>(dlg =>
                        {
                            // A WebLabel with locator .//label and attributes id;text; the assert
                            // reads the locator back from Shop.cfg.
                            Ui.Field<ComboBox>(dlg, "cboControlType").SelectedItem = "WebLabel";
                            Ui.Field<TextBox>(dlg, "txtControlLocator").Text = ".//label";
                            Ui.Field<TextBox>(dlg, "txtControlAttributes").Text = "id;text";
                            Ui.Click(dlg, "btnOK");
                        });
                        Ui.Call(window, "WebControls_OnAdd");
                        Assert.Contains("locator=\".//label\"", File.ReadAllText(Path.Combine(solution, "Shop.cfg")));

                        // Generate code and tests, then compose a script from the page objects.
                        Ui.Call(window, "OnGenerateCode", null, EventArgs.Empty);
                        Ui.Call(window, "OnGenerateTests", null, EventArgs.Empty);
                        Assert.Contains("ContactContactPage.cs", Nodes(Ui.Field<TreeView>(Ui.Field<UserControlSolutionExplorer>(window, "solutionExplorer"), "treeViewCtrl")));
                        Assert.Contains("PageTests", Nodes(Ui.Field<TreeView>(testExplorer, "treeViewCtrl")));
                        ui.Answer<ScriptBuilderDlg>(dlg =>
                        {
                            Ui.Field<TextBox>(dlg, "txtName").Text = "Contact Email";
                            Ui.Field<TextBox>(dlg, "txtCategory").Text = "Business";
                            // Four filter texts are each entered with an Enter key press, in this
                            // order, and the script asserted below comes out of them.
                            foreach (string step in new[] { "getmainmenu", "linkcontact", "getemail", "assertequalto" })
                            {
                                Ui.Field<TextBox>(dlg, "txtMethodFilter").Text = step;
                                Ui.Call(dlg, "txtMethodFilter_KeyDown", null, new KeyEventArgs(Keys.Enter));
                            }
                            Ui.Click(dlg, "btnOK");
                        }).Answer<ScriptBuilderArgumentsDlg>(dlg =>
                        {
                            // An empty first argument and email3 as the second give the
                            // Assert.That(email3, Is.EqualTo("")) line checked once the script is
                            // written.
                            Ui.Field<TextBox>(dlg, "txtArgument1").Text = "";
                            Ui.Field<TextBox>(dlg, "txtArgument2").Text = "email3";
                            Ui.Click(dlg, "bntOK");
                        });
                        Ui.Call(window, "OnScriptBuilder", null, EventArgs.Empty);
                        // The name Contact Email and the category Business give
                        // BusinessTests/ContactEmailTests.cs in the tests project: the space is
                        // dropped and Tests is appended.
                        string script = Path.Combine(solution, "Shop.Web.API.Tests", "BusinessTests", "ContactEmailTests.cs");
                        Assert.Contains("Assert.That(email3, Is.EqualTo(\"\")", File.ReadAllText(script));

                        // Run the script's category from the test explorer: build, run and report.
                        testExplorer.SelectNodeByTag(Path.GetDirectoryName(script));
                        Ui.Call(testExplorer, "onRunTestsClick", null, EventArgs.Empty);
                        string result = Path.Combine(solution, "Results", "NunitBusinessTests.xml");
                        Assert.Equal("Passed", (string)XDocument.Load(result).Root.Attribute("result"));
                        Assert.True(Ui.Field<UserControlWebBrowser>(window, "webBrowserView").Visible);
                        Assert.Contains("Test Report", Nodes(Ui.Field<TreeView>(testExplorer, "treeViewCtrl")));

                        window.Close();
                        Assert.Equal(0, ui.Pending);
                        Assert.Empty(ui.Unexpected);
                    }
                });

                // Read after the UI work returns: exactly one message box appeared in the whole
                // run, the one that refused the invalid page name.
                Assert.Contains("invalid characters", messages.Single());
            }
        }

        /// <summary>
        /// Collects the text of every node at every depth with an explicit stack. The order differs
        /// from the tree's: roots A and B, with child C under A, give B, A, C, which does not
        /// matter to the Contains checks.
        /// </summary>
        private static List<string> Nodes(TreeView tree)
        {
            var texts = new List<string>();
            var pending = new Stack<TreeNode>(tree.Nodes.Cast<TreeNode>());
            while (pending.Count > 0)
            {
                TreeNode node = pending.Pop();
                texts.Add(node.Text);
                foreach (TreeNode child in node.Nodes)
                    pending.Push(child);
            }
            return texts;
        }
    }
}
