/*
 * Shows, in a tree, the NUnit test classes found under a configuration's test generator folder,
 * grouped by project folder and by category, plus a report node when an Index.html report exists.
 * UpdateTreeView rebuilds the whole tree. The host reads the selection back through
 * GetSelectedNodeTag, GetSelectedNodeText and GetSelectedNodeImageIndex, and can restore it with
 * SelectNodeByTag. A right-click enables context menu items according to the kind of node clicked.
 * Selection changes and menu clicks are forwarded through five events whose handlers take no
 * arguments, so subscribers must query the getters to learn what was acted on.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using FenleLia.Utilities;
using Renroria.Web.Spider;

namespace FenleLia
{
    /// <summary>
    /// A node's kind is carried only in its ImageIndex, set from TestTypes when the node is built;
    /// onNodeMouseClick and GetSelectedNodeImageIndex both rely on that index to tell projects,
    /// categories, classes and reports apart.
    /// </summary>
    public class UserControlTestExplorer : UserControl
    {
        #region CREATOR

        /// <summary>
        /// user interface component of the Framework Manager Test Explorer
        /// </summary>
        public UserControlTestExplorer()
        {
            InitializeComponent();
        }

        /// <summary>
        /// dispose
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // The components container owns the image list and the context menu, so disposing it
            // releases them; the tree view is a child control and is disposed by the base class.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region INTERFACE

        #region delegates

        /// <summary>
        /// None of these delegates carry data; a subscriber learns which node was acted on by
        /// calling the selection getters after the event fires.
        /// </summary>
        public delegate void OnAfterSelectViewItemHandler();
        public delegate void OnRunTestsViewItemHandler();
        public delegate void OnRunTestsAsDebugViewItemHandler();
        public delegate void OnClearTestResultsViewItemHandler();
        public delegate void OnOpenTestResultsInBrowserViewItemHandler();

        #endregion

        #region variables

        /// <summary>
        /// Backing fields for the events below; null means no subscriber, which is why each raiser
        /// checks for null before invoking.
        /// </summary>
        private OnAfterSelectViewItemHandler _onAfterSelect = null;
        private OnRunTestsViewItemHandler _onRunTests = null;
        private OnRunTestsAsDebugViewItemHandler _onRunTestsDebug = null;
        private OnClearTestResultsViewItemHandler _onClearTests = null;
        private OnOpenTestResultsInBrowserViewItemHandler _onOpenTestResultsInBrowser = null;

        #endregion

        #region events

        /// <summary>
        /// event handler to interface when a test becomes available for selection
        /// </summary>
        public event OnAfterSelectViewItemHandler OnAfterSelectTreeViewItem
        {
            // Add and remove lock on this control so concurrent subscriptions do not lose a
            // handler; Delegate.Combine with a null field returns the new handler, and removing
            // the last handler returns null again.
            add { lock (this) { _onAfterSelect = (OnAfterSelectViewItemHandler)Delegate.Combine(_onAfterSelect, value); } }
            remove { lock (this) { _onAfterSelect = (OnAfterSelectViewItemHandler)Delegate.Remove(_onAfterSelect, value); } }
        }

        /// <summary>
        /// event handler to interface when a user is requesting to run tests in standard execution mode
        /// </summary>
        public event OnRunTestsViewItemHandler OnRunTestsTreeViewItem
        {
            add { lock (this) { _onRunTests = (OnRunTestsViewItemHandler)Delegate.Combine(_onRunTests, value); } }
            remove { lock (this) { _onRunTests = (OnRunTestsViewItemHandler)Delegate.Remove(_onRunTests, value); } }
        }

        /// <summary>
        /// event handler to interface when a user is requesting to run tests in debug execution mode
        /// </summary>
        public event OnRunTestsAsDebugViewItemHandler OnRunTestsAsDebugTreeViewItem
        {
            add { lock (this) { _onRunTestsDebug = (OnRunTestsAsDebugViewItemHandler)Delegate.Combine(_onRunTestsDebug, value); } }
            remove { lock (this) { _onRunTestsDebug = (OnRunTestsAsDebugViewItemHandler)Delegate.Remove(_onRunTestsDebug, value); } }
        }

        /// <summary>
        /// event handler to interface when a user is requesting to clear test results
        /// </summary>
        public event OnClearTestResultsViewItemHandler OnClearTestResultsTreeViewItem
        {
            add { lock (this) { _onClearTests = (OnClearTestResultsViewItemHandler)Delegate.Combine(_onClearTests, value); } }
            remove { lock (this) { _onClearTests = (OnClearTestResultsViewItemHandler)Delegate.Remove(_onClearTests, value); } }
        }

        /// <summary>
        /// event handler to interface when a user is requesting to open test results in the browser
        /// </summary>
        public event OnOpenTestResultsInBrowserViewItemHandler OnOpenTestResultsInBrowserTreeViewItem
        {
            add { lock (this) { _onOpenTestResultsInBrowser = (OnOpenTestResultsInBrowserViewItemHandler)Delegate.Combine(_onOpenTestResultsInBrowser, value); } }
            remove { lock (this) { _onOpenTestResultsInBrowser = (OnOpenTestResultsInBrowserViewItemHandler)Delegate.Remove(_onOpenTestResultsInBrowser, value); } }
        }

        #endregion

        #region eventHandlers

        /// <summary>
        /// populate the context menu on the selected node
        /// </summary>
        private void onNodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            // Only treeViewCtrl has this handler attached, so sender is always that tree view.
            TreeView treeView = sender as TreeView;

            // Select the clicked node
            treeView.SelectedNode = e.Node;

            if (e.Button == MouseButtons.Right)
            {
                // disable all context menu actions
                this.testContextMenuRunTests.Enabled = false;
                // All four items are reset on every right-click so that what a previous node
                // enabled does not carry over to this one.
                this.testContextMenuRunTestsDebug.Enabled = false;
                this.testContextMenuClearTests.Enabled = false;
                this.testContextMenuOpenInBrowser.Enabled = false;

                // The menu opens at the click point before the items are enabled; the Enabled
                // values below are set on the menu while it is already open.
                this.contextMenuTest.Show(treeView, e.Location);

                // populate context menu based upon the type of selection
                if (e.Node.ImageIndex == (int)TestTypes.Project)
                {
                    // SelectedNode was just set to e.Node, so this check passes whenever the
                    // clicked node exists; a project node enables only Run Tests.
                    if (this.treeViewCtrl.SelectedNode != null)
                    {
                        this.testContextMenuRunTests.Enabled = true;
                    }
                }

                else if (e.Node.ImageIndex == (int)TestTypes.Category)
                {
                    TreeNode selectedNode = this.treeViewCtrl.SelectedNode;

                    // The category node's Name is the category string, so for example "SmokeTests"
                    // enables Run Tests while "Smoke" leaves every item disabled.
                    if (selectedNode != null && selectedNode.Name.ToString().EndsWith("Tests"))
                    {
                        this.testContextMenuRunTests.Enabled = true;
                    }
                }

                else if (e.Node.ImageIndex == (int)TestTypes.Class)
                {
                    TreeNode selectedNode = this.treeViewCtrl.SelectedNode;

                    // The class node's Name is the class name; "LoginTests" enables both Run Tests
                    // and Run Tests as Debug, while "LoginPage" leaves every item disabled.
                    if (selectedNode != null && selectedNode.Name.ToString().EndsWith("Tests"))
                    {
                        this.testContextMenuRunTests.Enabled = true;
                        this.testContextMenuRunTestsDebug.Enabled = true;
                    }
                }

                else if (e.Node.ImageIndex == (int)TestTypes.Results)
                {
                    // The report node enables only Clear Results and Open Results in Browser; the
                    // root node matches none of these branches, so its menu stays fully disabled.
                    if (this.treeViewCtrl.SelectedNode != null)
                    {
                        this.testContextMenuClearTests.Enabled = true;
                        this.testContextMenuOpenInBrowser.Enabled = true;
                    }
                }
            }
        }

        /// <summary>
        /// inform subscribers that user has selected the view item
        /// </summary>
        private void onAfterSelect(object sender, TreeViewEventArgs e)
        {
            // inform subscriber that a test entity has been selected
            if (_onAfterSelect != null)
            {
                // Fires on every selection change, including the ones made in code by
                // onNodeMouseClick and SelectNodeByTag, not only on keyboard or mouse navigation.
                _onAfterSelect();
            }
        }

        /// <summary>
        /// inform subscribers that user wants to run the selected tests
        /// </summary>
        private void onRunTestsClick(object sender, EventArgs e)
        {
            // Each menu click is forwarded as-is; the menu's Enabled state is the only gate on
            // which node kinds can trigger which request.
            if (_onRunTests != null)
            {
                _onRunTests();
            }
        }

        /// <summary>
        /// inform subscribers that user want to run the selected tests in debug mode
        /// </summary>
        private void onRunTestsDebugClick(object sender, EventArgs e)
        {
            if (_onRunTestsDebug != null)
            {
                _onRunTestsDebug();
            }
        }

        /// <summary>
        /// inform subscribers that user wants to clear the test results
        /// </summary>
        private void onClearTestResultsClick(object sender, EventArgs e)
        {
            if (_onClearTests != null)
            {
                _onClearTests();
            }
        }

        /// <summary>
        /// inform subscribers that user wants to open the results in a browser
        /// </summary>
        private void onOpenTestResultsInBrowserClick(object sender, EventArgs e)
        {
            if (_onOpenTestResultsInBrowser != null)
            {
                _onOpenTestResultsInBrowser();
            }
        }

        #endregion

        #region methods

        /// <summary>
        /// update the tree view from the configuration file
        /// </summary>
        /// <param name="configuration"></param>
        internal void UpdateTreeView(SpiderConfiguration configuration)
        {
            // The tree is rebuilt from scratch and the old selection is lost; a caller can restore
            // it afterwards with SelectNodeByTag.
            this.treeViewCtrl.Nodes.Clear();

            string rootName = "Tests";
            if (!String.IsNullOrEmpty(configuration.ProjectName))
            {
                // With ProjectName "Shop" the root reads "Tests - Shop"; with a null or empty name
                // it stays "Tests".
                rootName = rootName + " - " + configuration.ProjectName;
            }

            TreeNode rootNode = new TreeNode(rootName, (int)TestTypes.Solution, (int)TestTypes.Solution);
            // The root's tag may be null or empty here, and GetSelectedNodeTag returns null for a
            // null tag.
            rootNode.Tag = configuration.SolutionPath;
            treeViewCtrl.Nodes.Add(rootNode);

            // no need to continue if there is no project path
            if (String.IsNullOrEmpty(configuration.SolutionPath))
            {
                // With no solution path the tree holds only the root node, with no project or
                // report children.
                return;
            }

            // populate the test view with available tests in the project test generator folder
            addPathToTreeView(configuration.GetTestGeneratorPath(), rootNode);

            // populate the report view
            populateTreeWithTestReport(configuration.GetSolutionPath(), rootNode);

            // expand all nodes
            rootNode.Expand();

            // Expands just the first level below the root; project nodes are already fully
            // expanded by addPathToTreeView.
            foreach (TreeNode item in rootNode.Nodes)
            {
                item.Expand();
            }
        }

        /// <summary>
        /// give focus to the user control
        /// </summary>
        internal void SelectTreeViewControl()
        {
            treeViewCtrl.Select();
        }

        /// <summary>
        /// return the selected node tag
        /// </summary>
        /// <returns></returns>
        internal string GetSelectedNodeTag()
        {
            // Null covers both cases: no selected node, or a selected node without a tag.
            if (this.treeViewCtrl.SelectedNode == null) 
            {
                return null;
            }

            if (this.treeViewCtrl.SelectedNode.Tag == null)
            {
                return null;
            }

            return this.treeViewCtrl.SelectedNode.Tag.ToString();
        }

        /// <summary>
        /// return the selected node text
        /// </summary>
        /// <returns></returns>
        internal string GetSelectedNodeText()
        {
            if (this.treeViewCtrl.SelectedNode == null)
            {
                return null;
            }

            return this.treeViewCtrl.SelectedNode.Text;
        }

        /// <summary>
        /// return the selected node image index
        /// </summary>
        /// <returns></returns>
        internal int GetSelectedNodeImageIndex()
        {
            if (this.treeViewCtrl.SelectedNode == null)
            {
                // -1 is not a valid image index, so it signals that nothing is selected.
                return -1;
            }

            return this.treeViewCtrl.SelectedNode.ImageIndex;
        }

        /// <summary>
        /// select the tree node according to the tag value
        /// </summary>
        /// <param name="value"></param>
        internal void SelectNodeByTag(string value)
        {
            // The tree is empty until the first UpdateTreeView call, so there is nothing to
            // search.
            if (this.treeViewCtrl.Nodes.Count == 0){
                return;
            }

            // The search starts at the root's children, so the root node itself is never matched
            // by its tag.
            TreeNode treeNode = findNodeByTag(this.treeViewCtrl.Nodes[0], value);

            if (treeNode != null)
            {
                this.treeViewCtrl.SelectedNode = treeNode;
            }

            // The tree gets focus even when no node matched; in that case the current selection is
            // left as it was.
            this.treeViewCtrl.Select();
        }

        #endregion

        #region helpers

        /// <summary>
        /// populate the tree view
        /// </summary>
        /// <param name="path"></param>
        /// <param name="rootNode"></param>
        private void addPathToTreeView(string path, TreeNode rootNode)
        {
            // A missing folder adds nothing, not even an empty project node.
            if (Directory.Exists(path))
            {
                TreeNode pathNode = new TreeNode(Path.GetFileName(path), (int)TestTypes.Project, (int)TestTypes.Project);
                pathNode.Tag = path;
                rootNode.Nodes.Add(pathNode);

                // Searches all subfolders for .cs files, then drops any file that sits under an
                // obj, bin or Properties folder.
                var files = Directory.GetFiles(path, "*.cs", SearchOption.AllDirectories).Where(x => isSearchFolder(x)).ToList();

                foreach (string file in files)
                {
                    string fileContents = FrameworkManagerProject.ReadFile(file);

                    // Files that NunitTestUtilities does not recognise as test classes are skipped
                    // without adding a node.
                    if (NunitTestUtilities.IsNunitTestClass(fileContents))
                    {
                        string className = NunitTestUtilities.GetTestClassName(fileContents);
                        string testCategory = NunitTestUtilities.GetLastTestCategory(fileContents);

                        TreeNode testCategoryNode = null;

                        // Find with false looks only among the project node's direct children,
                        // matching on the node Name set to the category string.
                        if (pathNode.Nodes.Find(testCategory, false).Length != 0)
                        {
                            testCategoryNode = pathNode.Nodes.Find(testCategory, false)[0];
                        }

                        if (testCategoryNode == null)
                        {
                            testCategoryNode = new TreeNode(testCategory, (int)TestTypes.Category, (int)TestTypes.Category);
                            testCategoryNode.Name = testCategory;
                            // A category's tag is the folder of the first file that created it;
                            // later files in the same category but in other folders do not change
                            // it.
                            testCategoryNode.Tag = Path.GetDirectoryName(file);
                            pathNode.Nodes.Add(testCategoryNode);
                        }

                        // Within one category a class name appears once; a second file declaring
                        // the same class name is skipped, and the node's tag keeps the first
                        // file's path.
                        if (testCategoryNode.Nodes.Find(className, false).Length == 0)
                        {
                            TreeNode testNode = new TreeNode(className, (int)TestTypes.Class, (int)TestTypes.Class);
                            testNode.Name = className;
                            testNode.Tag = file;
                            testCategoryNode.Nodes.Add(testNode);
                        }
                    }
                }

                pathNode.ExpandAll();
            }
        }

        /// <summary>
        /// populate the tree view with html test report
        /// </summary>
        /// <param name="solutionPath"></param>
        /// <param name="rootNode"></param>
        private void populateTreeWithTestReport(string solutionPath, TreeNode rootNode)
        {
            // For a solution path S this checks S\Results\TestReport\Index.html; the report node
            // is added only when that file exists.
            string filePath = Path.Combine(solutionPath, "Results", "TestReport", "Index.html");

            if (File.Exists(filePath))
            {
                TreeNode testNode = new TreeNode("Test Report", (int)TestTypes.Results, (int)TestTypes.Results);
                // The node's Name is "Index.html" and its tag is the full report path, which is
                // what GetSelectedNodeTag returns for it.
                testNode.Name = Path.GetFileName(filePath);
                testNode.Tag = filePath;
                rootNode.Nodes.Add(testNode);
            }
        }

        /// <summary>
        /// find the tree node by tag value
        /// </summary>
        /// <param name="treeNode"></param>
        /// <param name="value"></param>
        /// <returns></returns>
        private TreeNode findNodeByTag(TreeNode treeNode, string value)
        {
            // Depth-first and pre-order: each child is checked before its subtree, and the first
            // match wins; tags are compared as strings with case-sensitive equality.
            foreach (TreeNode childNode in treeNode.Nodes)
            {
                if (childNode.Tag != null && childNode.Tag.ToString() == value)
                {
                    return childNode;
                }

                if (childNode.Nodes.Count > 0)
                {
                    TreeNode node = findNodeByTag(childNode, value);
                    if (node != null)
                    {
                        return node;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// is search folder
        /// </summary>
        /// <param name="x"></param>
        /// <returns></returns>
        private bool isSearchFolder(string x)
        {
            // Folder names are matched exactly and case-sensitively, so "obj" is excluded but
            // "Obj" or "objects" are not.
            Func<string, bool> excludeFolder = folderName => folderName == "obj" || folderName == "bin" || folderName == "Properties";

            string fileName = Path.GetFileName(x);
            if (excludeFolder(fileName))
            {
                return false;
            }

            // Walks up through every ancestor of the file until GetDirectoryName returns null or
            // empty, for example "src\App\obj\Debug\X.cs" is rejected at "obj"; the walk continues
            // above the search root, so a generator folder that itself lies under a bin folder
            // yields no files.
            for (string directoryPath = Path.GetDirectoryName(x); !string.IsNullOrEmpty(directoryPath); directoryPath = Path.GetDirectoryName(directoryPath))
            {
                if (excludeFolder(Path.GetFileName(directoryPath))) 
                {
                    return false;
                }
            }

            return true;
        }

        #endregion

        #endregion

        #region designer

        /// <summary>
        /// Designer-created fields; imageListTest and contextMenuTest are registered with
        /// components and released through it in Dispose.
        /// </summary>
        private IContainer components = null;
        private TreeView treeViewCtrl;
        private ImageList imageListTest;
        private ContextMenuStrip contextMenuTest;
        private ToolStripMenuItem testContextMenuRunTests;
        private ToolStripMenuItem testContextMenuRunTestsDebug;
        private ToolStripSeparator toolStripSeparator7;
        private ToolStripMenuItem testContextMenuClearTests;
        private ToolStripSeparator toolStripSeparator11;
        private ToolStripMenuItem testContextMenuOpenInBrowser;

        /// <summary>
        /// build the user interface layout
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(UserControlTestExplorer));
            this.treeViewCtrl = new TreeView();
            this.imageListTest = new ImageList(this.components);
            this.contextMenuTest = new ContextMenuStrip(this.components);
            this.testContextMenuRunTests = new ToolStripMenuItem();
            this.testContextMenuRunTestsDebug = new ToolStripMenuItem();
            this.toolStripSeparator7 = new ToolStripSeparator();
            this.testContextMenuClearTests = new ToolStripMenuItem();
            this.toolStripSeparator11 = new ToolStripSeparator();
            this.testContextMenuOpenInBrowser = new ToolStripMenuItem();
            this.contextMenuTest.SuspendLayout();
            this.SuspendLayout();
            // 
            // treeViewCtrl
            // 
            this.treeViewCtrl.Dock = DockStyle.Fill;
            this.treeViewCtrl.ImageIndex = 0;
            this.treeViewCtrl.ImageList = this.imageListTest;
            this.treeViewCtrl.Location = new Point(0, 0);
            this.treeViewCtrl.Name = "treeViewCtrl";
            this.treeViewCtrl.SelectedImageIndex = 0;
            this.treeViewCtrl.Size = new Size(250, 400);
            this.treeViewCtrl.TabIndex = 0;
            this.treeViewCtrl.AfterSelect += new TreeViewEventHandler(this.onAfterSelect);
            this.treeViewCtrl.NodeMouseClick += new TreeNodeMouseClickEventHandler(this.onNodeMouseClick);
            // 
            // imageListTest
            // 
            this.imageListTest.ImageStream = (ImageListStreamer)resources.GetObject("imageListTest.ImageStream");
            this.imageListTest.TransparentColor = Color.Transparent;
            this.imageListTest.Images.SetKeyName(0, "TestProject_16x.png");
            this.imageListTest.Images.SetKeyName(1, "Project.png");
            this.imageListTest.Images.SetKeyName(2, "Folder.png");
            this.imageListTest.Images.SetKeyName(3, "test_16xMD.png");
            this.imageListTest.Images.SetKeyName(4, "ReportProjectWizard_16x.png");
            // 
            // contextMenuTest
            // 
            this.contextMenuTest.Items.AddRange(new ToolStripItem[] {
                this.testContextMenuRunTests,
                this.testContextMenuRunTestsDebug,
                this.toolStripSeparator7,
                this.testContextMenuClearTests,
                this.toolStripSeparator11,
                this.testContextMenuOpenInBrowser});
            this.contextMenuTest.Name = "contextMenuTest";
            this.contextMenuTest.Size = new Size(202, 104);
            // 
            // testContextMenuRunTests
            // 
            this.testContextMenuRunTests.AccessibleDescription = "";
            this.testContextMenuRunTests.Name = "testContextMenuRunTests";
            this.testContextMenuRunTests.Size = new Size(201, 22);
            this.testContextMenuRunTests.Text = "Run Tests";
            this.testContextMenuRunTests.Click += new EventHandler(this.onRunTestsClick);
            // 
            // testContextMenuRunTestsDebug
            // 
            this.testContextMenuRunTestsDebug.Name = "testContextMenuRunTestsDebug";
            this.testContextMenuRunTestsDebug.Size = new Size(201, 22);
            this.testContextMenuRunTestsDebug.Text = "Run Tests as Debug";
            this.testContextMenuRunTestsDebug.Click += new EventHandler(this.onRunTestsDebugClick);
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            this.toolStripSeparator7.Size = new Size(198, 6);
            // 
            // testContextMenuClearTests
            // 
            this.testContextMenuClearTests.Name = "testContextMenuClearTests";
            this.testContextMenuClearTests.Size = new Size(201, 22);
            this.testContextMenuClearTests.Text = "Clear Results...";
            this.testContextMenuClearTests.Click += new EventHandler(this.onClearTestResultsClick);
            // 
            // toolStripSeparator11
            // 
            this.toolStripSeparator11.Name = "toolStripSeparator11";
            this.toolStripSeparator11.Size = new Size(198, 6);
            // 
            // testContextMenuOpenInBrowser
            // 
            this.testContextMenuOpenInBrowser.Name = "testContextMenuOpenInBrowser";
            this.testContextMenuOpenInBrowser.Size = new Size(201, 22);
            this.testContextMenuOpenInBrowser.Text = "Open Results in Browser";
            this.testContextMenuOpenInBrowser.Click += new EventHandler(this.onOpenTestResultsInBrowserClick);
            // 
            // UserControlTestExplorer
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.treeViewCtrl);
            this.Name = "UserControlTestExplorer";
            this.Size = new Size(250, 400);
            this.contextMenuTest.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
