/*
 * A WinForms user control that shows a solution as a tree of folders and .cs files and offers a
 * right-click menu for the node under the mouse. UpdateTreeView rebuilds the tree from a
 * SpiderConfiguration: one root, two project nodes for the code and test generator paths, then
 * every folder and class file below them, each node tagged with its full path and given a
 * SolutionTypes image index. UpdateTreeView also saves the project name and both generator paths,
 * which the right-click handler reads to decide which menu items to enable. Menu clicks and
 * selection changes are forwarded as events without arguments, so a host reads the current node
 * back through the GetSelectedNode methods.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Resources;
using System.Windows.Forms;
using Renroria.Web.Spider;


namespace FenleLia
{
    public class UserControlSolutionExplorer : UserControl
    {
        /// <summary>
        /// These events carry no data; a subscriber asks the control for the selected node's tag,
        /// text or image index.
        /// </summary>
        public delegate void OnOpenVisualStudioTreeViewItemHandler();

        public event OnOpenVisualStudioTreeViewItemHandler OnOpenVisualStudioTreeViewItem;

        public delegate void OnCreateExtensionClassTreeViewItemHandler();

        public event OnCreateExtensionClassTreeViewItemHandler OnCreateExtensionClassTreeViewItem;

        public delegate void OnCreateExtensionMethodTreeViewItemHandler();

        public event OnCreateExtensionMethodTreeViewItemHandler OnCreateExtensionMethodTreeViewItem;

        public delegate void OnOpenFileExplorerTreeViewItemHandler();

        public event OnOpenFileExplorerTreeViewItemHandler OnOpenFileExplorerTreeViewItem;

        public delegate void OnAfterSelectViewItemHandler();

        public event OnAfterSelectViewItemHandler OnAfterSelectTreeViewItem;

        /// <summary>
        /// Set only at the end of UpdateTreeView, so they stay null until a configuration with a
        /// solution path is loaded; an empty solution path leaves the earlier values in place.
        /// </summary>
        private string projectName;
        /// <summary>
        /// Held with backslash separators so the prefix checks in the right-click handler can use
        /// literal "\\" segments.
        /// </summary>
        private string codeGeneratorPath;
        private string testGeneratorPath;

        private IContainer components;
        private TreeView treeViewCtrl;
        private ImageList imageListSolution;
        private ContextMenuStrip contextMenu;
        private ToolStripMenuItem solutionContextMenuOpenVisualStudio;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripMenuItem solutionContextMenuCreateExtensionClass;
        private ToolStripMenuItem solutionContextMenuCreateExtensionMethod;
        private ToolStripSeparator toolStripSeparator6;
        private ToolStripMenuItem solutionContextMenuOpenExplorer;

        /// <summary>
        /// Selects the clicked node for any button, then on a right click shows the context menu
        /// and enables items by node kind and, for class files, by path prefix.
        /// </summary>
        private void treeViewCtrl_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            TreeView control = sender as TreeView;

            // Select the node from the mouse click location
            control.SelectedNode = e.Node;

            // Handle right mouse click
            if (e.Button == MouseButtons.Right)
            {
                // Every right click starts with all four items disabled; only the branches below
                // turn items back on, so project and folder nodes get a menu with nothing enabled.
                this.solutionContextMenuOpenExplorer.Enabled = false;
                this.solutionContextMenuOpenVisualStudio.Enabled = false;
                this.solutionContextMenuCreateExtensionClass.Enabled = false;
                this.solutionContextMenuCreateExtensionMethod.Enabled = false;

                // Display the context menu
                this.contextMenu.Show(control, e.Location);

                // Handle selected solution
                if (e.Node.ImageIndex == (int)SolutionTypes.Solution)
                {
                    this.solutionContextMenuOpenExplorer.Enabled = true;
                    this.solutionContextMenuOpenVisualStudio.Enabled = true;
                }

                // Handle selected file
                else if (e.Node.ImageIndex == (int)SolutionTypes.Class)
                {
                    // SelectedNode was just set to e.Node, so this is the clicked node; class
                    // nodes always have their file path as Tag.
                    TreeNode current = this.treeViewCtrl.SelectedNode;
                    if (current != null)
                    {
                        // Paths are compared in Windows form, whatever separator they hold.
                        string value = current.Tag.ToString().Replace(Path.DirectorySeparatorChar, '\\');
                        // The else-if chain stops at the first matching prefix, so the order of
                        // checks matters. Example: codeGeneratorPath "C:\\Src\\Api" and Tag
                        // "C:\\Src\\Api\\Menus\\Main.cs" match here. StartsWith is case-sensitive,
                        // so "menus" would not match.
                        if (value.StartsWith(this.codeGeneratorPath + "\\Menus\\"))
                        {
                            this.solutionContextMenuCreateExtensionClass.Enabled = true;
                        }
                        else if (value.StartsWith(this.codeGeneratorPath + "\\Components\\"))
                        {
                            this.solutionContextMenuCreateExtensionClass.Enabled = true;
                        }
                        else if (value.StartsWith(this.codeGeneratorPath + "\\Pages\\"))
                        {
                            this.solutionContextMenuCreateExtensionClass.Enabled = true;
                        }
                        else if (value.StartsWith(this.codeGeneratorPath + "\\Base") && !value.Contains("BaseModel"))
                        {
                            this.solutionContextMenuCreateExtensionClass.Enabled = true;
                        }
                        else if (value.StartsWith(this.testGeneratorPath + "\\" + this.projectName + "UserModel.cs"))
                        {
                            this.solutionContextMenuCreateExtensionClass.Enabled = true;
                        }
                        else if (value.StartsWith(this.testGeneratorPath + "\\" + this.projectName + "UserModelFactory.cs"))
                        {
                            this.solutionContextMenuCreateExtensionClass.Enabled = true;
                        }
                        else if (value.StartsWith(this.testGeneratorPath + "\\Factories\\"))
                        {
                            this.solutionContextMenuCreateExtensionClass.Enabled = true;
                        }
                        else if (value.StartsWith(this.codeGeneratorPath + "\\Extensions\\"))
                        {
                            this.solutionContextMenuCreateExtensionMethod.Enabled = true;
                        }
                        else if (value.StartsWith(this.testGeneratorPath + "\\Extensions\\" + this.projectName + "UserModel.cs"))
                        {
                            this.solutionContextMenuCreateExtensionMethod.Enabled = false;
                        }
                        else if (value.StartsWith(this.testGeneratorPath + "\\Extensions\\"))
                        {
                            this.solutionContextMenuCreateExtensionMethod.Enabled = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Also runs when the selection is changed in code, such as by the click handler or
        /// SelectNodeByTag, whenever the selected node actually changes.
        /// </summary>
        private void treeViewCtrl_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (this.OnAfterSelectTreeViewItem != null)
            {
                this.OnAfterSelectTreeViewItem.Invoke();
            }
        }

        /// <summary>
        /// Each menu handler raises its event only when something has subscribed; otherwise the
        /// click does nothing.
        /// </summary>
        private void solutionContextMenuOpenVisualStudio_Click(object sender, EventArgs e)
        {
            if (this.OnOpenVisualStudioTreeViewItem != null)
            {
                this.OnOpenVisualStudioTreeViewItem.Invoke();
            }
        }

        private void solutionContextMenuCreateExtensionClass_Click(object sender, EventArgs e)
        {
            if (this.OnCreateExtensionClassTreeViewItem != null)
            {
                this.OnCreateExtensionClassTreeViewItem.Invoke();
            }
        }

        private void solutionContextMenuCreateExtensionMethod_Click(object sender, EventArgs e)
        {
            if (this.OnCreateExtensionMethodTreeViewItem != null)
            {
                this.OnCreateExtensionMethodTreeViewItem.Invoke();
            }
        }

        private void solutionContextMenuOpenExplorer_Click(object sender, EventArgs e)
        {
            if (this.OnOpenFileExplorerTreeViewItem != null)
            {
                this.OnOpenFileExplorerTreeViewItem.Invoke();
            }
        }

        /// <summary>
        /// Replaces the whole tree, so any expansion state and selection from before are lost.
        /// </summary>
        internal void UpdateTreeView(SpiderConfiguration configuration)
        {
            // Clear all nodes from tree view
            this.treeViewCtrl.Nodes.Clear();

            // Create a root node.
            string text = "Solution";
            // Example: project name "Shop" gives "Solution - Shop"; a null or empty name leaves
            // "Solution".
            if (!string.IsNullOrEmpty(configuration.ProjectName))
            {
                text = text + " - " + configuration.ProjectName;
            }
            TreeNode root = new TreeNode(text, (int)SolutionTypes.Solution, (int)SolutionTypes.Solution);
            // The root's tag may be null or empty; SelectNodeByTag can never match the root, since
            // FindNode only tests children.
            root.Tag = configuration.SolutionPath;

            // Add the root node.
            this.treeViewCtrl.Nodes.Add(root);

            // Handle no solution path
            if (string.IsNullOrEmpty(configuration.SolutionPath))
            {
                // Exit function as no solution is available
                return;
            }

            // Get the source code path
            string codePath = configuration.GetCodeGeneratorPath();
            // The labels "API" and "API Tests" are used as node text only when the generator path
            // is not an existing directory.
            this.AppendNodesForPath(root, "API", codePath);

            // Get the tests path
            codePath = configuration.GetTestGeneratorPath();
            this.AppendNodesForPath(root, "API Tests", codePath);

            // Expand the root node up to the project node level
            root.Expand();
            // Only the root and its two project nodes are expanded; folders below stay collapsed.
            foreach (TreeNode current in root.Nodes)
            {
                current.Expand();
            }

            // Save parameters
            this.projectName = configuration.ProjectName;
            // Same separator normalisation as applied to node tags in the right-click handler, so
            // both sides compare in backslash form.
            this.codeGeneratorPath = configuration.GetCodeGeneratorPath().Replace(Path.DirectorySeparatorChar, '\\');
            this.testGeneratorPath = configuration.GetTestGeneratorPath().Replace(Path.DirectorySeparatorChar, '\\');
        }

        internal void SelectTreeViewControl()
        {
            // Gives keyboard focus to the tree.
            this.treeViewCtrl.Select();
        }

        /// <summary>
        /// Returns null both when nothing is selected and when the selected node has no tag.
        /// </summary>
        internal string GetSelectedNodeTag()
        {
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

        internal string GetSelectedNodeText()
        {
            if (this.treeViewCtrl.SelectedNode == null)
            {
                return null;
            }
            return this.treeViewCtrl.SelectedNode.Text;
        }

        /// <summary>
        /// -1 means nothing is selected.
        /// </summary>
        internal int GetSelectedNodeImageIndex()
        {
            if (this.treeViewCtrl.SelectedNode == null)
            {
                return -1;
            }
            return this.treeViewCtrl.SelectedNode.ImageIndex;
        }

        /// <summary>
        /// Matches by exact string equality against node tags, which hold paths as returned by the
        /// Directory APIs, not the backslash form. Focus moves to the tree even when no node
        /// matches, and the current selection is then kept.
        /// </summary>
        internal void SelectNodeByTag(string value)
        {
            if (this.treeViewCtrl.Nodes.Count == 0)
            {
                return;
            }
            TreeNode node = this.FindNode(this.treeViewCtrl.Nodes[0], value);
            if (node != null)
            {
                this.treeViewCtrl.SelectedNode = node;
            }
            this.treeViewCtrl.Select();
        }

        /// <summary>
        /// Adds one project node and fills it. When path is not a directory it is replaced by the
        /// label, so the node shows the label, its tag is the label, and nothing is added below it
        /// unless a folder of that name exists relative to the working directory. Example:
        /// "C:\\Src\\Api" gives node text "Api".
        /// </summary>
        private void AppendNodesForPath(TreeNode root, string label, string path)
        {
            if (!Directory.Exists(path))
            {
                path = label;
            }

            // Add the node to the parent node
            TreeNode parentNode = new TreeNode(Path.GetFileName(path), (int)SolutionTypes.Project, (int)SolutionTypes.Project);
            parentNode.Tag = path;
            root.Nodes.Add(parentNode);

            // Node containing nodes for folders and class files
            AppendNodesForDirectory(path, parentNode);
        }

        /// <summary>
        /// Depth-first: each subfolder is added and filled before the next one, and files come
        /// after all folders, in the order the Directory calls return them. A missing directory
        /// adds nothing.
        /// </summary>
        private void AppendNodesForDirectory(string directory, TreeNode parent)
        {
            if (Directory.Exists(directory))
            {
                // Get all directories in the folder
                List<string> subDirectoryEntries = Directory.GetDirectories(directory).ToList();
                foreach (var subDirectoryEntry in subDirectoryEntries)
                {
                    // The folder name is compared whole, so a folder like "Jobs" is listed.
                    string folderName = Path.GetFileName(subDirectoryEntry);
                    // The comparison is case-sensitive, so "Bin" or "OBJ" would still be listed.
                    if (folderName != "bin" &&
                        folderName != "obj" &&
                        folderName != "Properties")
                    {
                        TreeNode subNode = new TreeNode(folderName, (int)SolutionTypes.Folder, (int)SolutionTypes.Folder);
                        subNode.Tag = subDirectoryEntry;

                        // Add the node as a child of the folder node
                        parent.Nodes.Add(subNode);

                        // Recursive call to populate sub-directories
                        AppendNodesForDirectory(subDirectoryEntry, subNode);
                    }
                }

                // Get all cs files in the folder
                List<string> classFiles = Directory.GetFiles(directory, "*.cs").ToList();
                // Files get the Class image, which is the only kind the right-click handler checks
                // against path prefixes.
                foreach (var classFile in classFiles)
                {
                    TreeNode subNode = new TreeNode(Path.GetFileName(classFile), (int)SolutionTypes.Class, (int)SolutionTypes.Class);
                    subNode.Tag = classFile;

                    // Add the node as a child of the folder node
                    parent.Nodes.Add(subNode);
                }
            }
        }

        /// <summary>
        /// Searches the children of node depth-first and returns the first tag match in tree order,
        /// so with duplicate tags the earliest node wins; a matching node is returned without
        /// searching below it.
        /// </summary>
        private TreeNode FindNode(TreeNode node, string value)
        {
            foreach (TreeNode child in node.Nodes)
            {
                if (child.Tag != null && child.Tag.ToString() == value)
                {
                    return child;
                }
                else if (child.Nodes.Count > 0)
                {
                    var result = this.FindNode(child, value);
                    if (result != null)
                    {
                        return result;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// components owns the image list and context menu, which were created with it; the tree
        /// view goes with the control's Controls through base.Dispose.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        public UserControlSolutionExplorer()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The image list's four entries, in this order, are what the SolutionTypes casts on nodes
        /// index into; the tree's default image index 0 applies to nodes created without one.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(UserControlSolutionExplorer));
            this.treeViewCtrl = new TreeView();
            this.imageListSolution = new ImageList(this.components);
            this.contextMenu = new ContextMenuStrip(this.components);
            this.solutionContextMenuOpenVisualStudio = new ToolStripMenuItem();
            this.toolStripSeparator5 = new ToolStripSeparator();
            this.solutionContextMenuCreateExtensionClass = new ToolStripMenuItem();
            this.solutionContextMenuCreateExtensionMethod = new ToolStripMenuItem();
            this.toolStripSeparator6 = new ToolStripSeparator();
            this.solutionContextMenuOpenExplorer = new ToolStripMenuItem();
            this.contextMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // treeViewCtrl
            // 
            this.treeViewCtrl.Dock = DockStyle.Fill;
            this.treeViewCtrl.ImageIndex = 0;
            this.treeViewCtrl.ImageList = this.imageListSolution;
            this.treeViewCtrl.Location = new Point(0, 0);
            this.treeViewCtrl.Name = "treeViewCtrl";
            this.treeViewCtrl.SelectedImageIndex = 0;
            this.treeViewCtrl.Size = new Size(250, 400);
            this.treeViewCtrl.TabIndex = 0;
            this.treeViewCtrl.AfterSelect += new TreeViewEventHandler(this.treeViewCtrl_AfterSelect);
            this.treeViewCtrl.NodeMouseClick += new TreeNodeMouseClickEventHandler(this.treeViewCtrl_NodeMouseClick);
            // 
            // imageListSolution
            // 
            this.imageListSolution.ImageStream = (ImageListStreamer)resources.GetObject("imageListSolution.ImageStream");
            this.imageListSolution.TransparentColor = Color.Transparent;
            this.imageListSolution.Images.SetKeyName(0, "Solution.png");
            this.imageListSolution.Images.SetKeyName(1, "Project.png");
            this.imageListSolution.Images.SetKeyName(2, "Folder.png");
            this.imageListSolution.Images.SetKeyName(3, "Class.png");
            // 
            // contextMenu
            // 
            this.contextMenu.ImageScalingSize = new Size(20, 20);
            this.contextMenu.Items.AddRange(new ToolStripItem[] {
                this.solutionContextMenuOpenVisualStudio,
                this.toolStripSeparator5,
                this.solutionContextMenuCreateExtensionClass,
                this.solutionContextMenuCreateExtensionMethod,
                this.toolStripSeparator6,
                this.solutionContextMenuOpenExplorer});
            this.contextMenu.Name = "contextMenu";
            this.contextMenu.Size = new Size(220, 126);
            // 
            // solutionContextMenuOpenVisualStudio
            // 
            this.solutionContextMenuOpenVisualStudio.Name = "solutionContextMenuOpenVisualStudio";
            this.solutionContextMenuOpenVisualStudio.Size = new Size(219, 22);
            this.solutionContextMenuOpenVisualStudio.Text = "Open in Visual Studio";
            this.solutionContextMenuOpenVisualStudio.Click += new EventHandler(this.solutionContextMenuOpenVisualStudio_Click);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new Size(216, 6);
            // 
            // solutionContextMenuCreateExtensionClass
            // 
            this.solutionContextMenuCreateExtensionClass.Name = "solutionContextMenuCreateExtensionClass";
            this.solutionContextMenuCreateExtensionClass.Size = new Size(219, 22);
            this.solutionContextMenuCreateExtensionClass.Text = "Create Extension Class...";
            this.solutionContextMenuCreateExtensionClass.Click += new EventHandler(this.solutionContextMenuCreateExtensionClass_Click);
            // 
            // solutionContextMenuCreateExtensionMethod
            // 
            this.solutionContextMenuCreateExtensionMethod.Name = "solutionContextMenuCreateExtensionMethod";
            this.solutionContextMenuCreateExtensionMethod.Size = new Size(219, 22);
            this.solutionContextMenuCreateExtensionMethod.Text = "Create Extension Method...";
            this.solutionContextMenuCreateExtensionMethod.Click += new EventHandler(this.solutionContextMenuCreateExtensionMethod_Click);
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            this.toolStripSeparator6.Size = new Size(216, 6);
            // 
            // solutionContextMenuOpenExplorer
            // 
            this.solutionContextMenuOpenExplorer.Name = "solutionContextMenuOpenExplorer";
            this.solutionContextMenuOpenExplorer.Size = new Size(219, 22);
            this.solutionContextMenuOpenExplorer.Text = "Open Folder in File Explorer";
            this.solutionContextMenuOpenExplorer.Click += new EventHandler(this.solutionContextMenuOpenExplorer_Click);
            // 
            // UserControlSolutionExplorer
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.treeViewCtrl);
            this.Name = "UserControlSolutionExplorer";
            this.Size = new Size(250, 400);
            this.contextMenu.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
