/*
 * Shows an object repository as a tree and passes tree selection and context menu choices to the
 * host through events that carry no arguments. The host fills the tree by calling UpdateTreeView
 * with a configuration and a repository. When an event fires, the host reads the current selection
 * through GetSelectedNodeText, GetSelectedNodeTag or GetSelectedNodeImageIndex. A right click
 * first makes the clicked node the selection, then opens the menu with items enabled according to
 * that node's image index. SelectNodeByKey finds nodes by the Name keys that UpdateTreeView
 * assigns.
 */
using System;
using System.Windows.Forms;

using Renroria.Web;
using FenleLia.Utilities;
using Renroria.Web.ObjectRepository;
using Renroria.Web.ObjectRepositoryReport;
using Renroria.Web.Spider;

namespace FenleLia
{
    public partial class UserControlRepositoryExplorer : UserControl
    {
        public UserControlRepositoryExplorer()
        {
            InitializeComponent();
        }

        #region Delegates
        /// <summary>
        /// None of these events pass the node to subscribers, so a subscriber must read the
        /// selection back from this control through its Get methods.
        /// </summary>
        public delegate void OnAddTreeViewItemHandler();
        public event OnAddTreeViewItemHandler OnAddTreeViewItem;

        public delegate void OnEditTreeViewItemHandler();
        public event OnEditTreeViewItemHandler OnEditTreeViewItem;

        public delegate void OnDeleteTreeViewItemHandler();
        public event OnDeleteTreeViewItemHandler OnDeleteTreeViewItem;

        public delegate void OnAfterSelectViewItemHandler();
        public event OnAfterSelectViewItemHandler OnAfterSelectTreeViewItem;

        public delegate void OnClearAllTreeViewItemHandler();
        public event OnClearAllTreeViewItemHandler OnClearAllTreeViewItem;
        #endregion Delegates

        #region Events
        /// <summary>
        /// Every mouse click, right or left, makes the clicked node the selection, which raises
        /// AfterSelect and so OnAfterSelectTreeViewItem. This lets the Add, Edit and Delete
        /// handlers act on the node that was right-clicked. Group nodes for menus, components or
        /// pages enable only Add. Item nodes enable Edit and Delete. Any other node, such as the
        /// root or the report, leaves all three disabled. Clear All is never reset here and keeps
        /// whatever state it had.
        /// </summary>
        private void TreeViewCtrl_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            // Set selected node for mouse right click selection event. 
            TreeView tView = sender as TreeView;
            tView.SelectedNode = e.Node;

            if (e.Button == MouseButtons.Right)
            {
                // Reset enabled:
                this.repositoryContextMenuAdd.Enabled    = false;
                this.repositoryContextMenuEdit.Enabled   = false;
                this.repositoryContextMenuDelete.Enabled = false;

                // Show context menu
                contextMenuStrip1.Show(tView, e.Location);

                // Set which menu items are enabled/active.
                if ((e.Node.ImageIndex == (int)RepositoryTypes.Menus) || (e.Node.ImageIndex == (int)RepositoryTypes.Components) || (e.Node.ImageIndex == (int)RepositoryTypes.Pages))
                {
                    if (this.treeViewCtrl.SelectedNode != null)
                    {
                        this.repositoryContextMenuAdd.Enabled    = true;
                    }
                }
                else if ((e.Node.ImageIndex == (int)RepositoryTypes.Menu) || (e.Node.ImageIndex == (int)RepositoryTypes.Component) || (e.Node.ImageIndex == (int)RepositoryTypes.Page))
                {
                    if (this.treeViewCtrl.SelectedNode != null)
                    {
                        this.repositoryContextMenuEdit.Enabled   = true;
                        this.repositoryContextMenuDelete.Enabled = true;
                    }
                }
            }
        }

        /// <summary>
        /// Relays every selection change, including those caused by right clicks and by
        /// SelectNodeByKey.
        /// </summary>
        private void OnAfterSelectTreeView(object sender, TreeViewEventArgs e)
        {
           if (OnAfterSelectTreeViewItem != null)
           {
               OnAfterSelectTreeViewItem();
           }
        }

        /// <summary>
        /// Returns silently when nothing is selected, so subscribers may assume a selected node
        /// exists.
        /// </summary>
        private void RepositoryContextMenuAdd_Click(object sender, EventArgs e)
        {
            if (this.treeViewCtrl.SelectedNode == null) return;

            if (OnAddTreeViewItem != null)
            {
                OnAddTreeViewItem();
            }
        }

        private void RepositoryContextMenuEdit_Click(object sender, EventArgs e)
        {
            if (this.treeViewCtrl.SelectedNode == null) return;

            if (OnEditTreeViewItem != null)
            {
                OnEditTreeViewItem();
            }
        }

        private void RepositoryContextMenuDelete_Click(object sender, EventArgs e)
        {
            if (this.treeViewCtrl.SelectedNode == null) return;

            if (OnDeleteTreeViewItem != null)
            {
                OnDeleteTreeViewItem();
            }
        }

        /// <summary>
        /// Unlike Add, Edit and Delete, this fires whether or not a node is selected.
        /// </summary>
        private void RepositoryContextMenuClearAll_Click(object sender, EventArgs e)
        {
            if (OnClearAllTreeViewItem != null)
            {
                OnClearAllTreeViewItem();
            }
        }
        #endregion Events

        #region Public Methods
        /// <summary>
        /// Clears and rebuilds the whole tree on each call, so earlier selection and expansion are
        /// lost. With ProjectName "Shop" the root reads "Repository - Shop", while a null or empty
        /// name gives just "Repository". Each node's image index is also its RepositoryTypes value,
        /// which the right-click handler reads back. Item nodes take the object's name as their
        /// Name key so that SelectNodeByKey can find them.
        /// </summary>
        internal void UpdateTreeView(SpiderConfiguration configuration, GenericObjectRepository objectRepository)
        {
            this.treeViewCtrl.Nodes.Clear();

            string repositoryText = "Repository";
            if (!String.IsNullOrEmpty(configuration.ProjectName))
            {
                repositoryText = repositoryText + " - " + configuration.ProjectName;
            }

            TreeNode tNodeTest = new TreeNode(repositoryText, (int)RepositoryTypes.Repository, (int)RepositoryTypes.Repository);
            tNodeTest.Name = RepositoryTypes.Repository.ToString();

            // Menu subitems
            TreeNode tMenu = new TreeNode(RepositoryTypes.Menus.ToString(), (int)RepositoryTypes.Menus, (int)RepositoryTypes.Menus);
            tMenu.Name = RepositoryTypes.Menus.ToString();
            // Child nodes appear in the order the repository's GetOrderedList methods return them.
            foreach (ObjectRepositoryMenu menu in objectRepository.GetOrderedListOfMenus())
            {
                TreeNode tMenuSub = new TreeNode(menu.Name, (int)RepositoryTypes.Menu, (int)RepositoryTypes.Menu);
                tMenuSub.Name = menu.Name;

                tMenu.Nodes.Add(tMenuSub);
            }
            tNodeTest.Nodes.Add(tMenu);

            // Components subitems
            TreeNode tComponents = new TreeNode(RepositoryTypes.Components.ToString(), (int)RepositoryTypes.Components, (int)RepositoryTypes.Components);
            tComponents.Name = RepositoryTypes.Components.ToString();
            foreach (ObjectRepositoryComponent component in objectRepository.GetOrderedListOfComponents())
            {
                TreeNode tComponentSub = new TreeNode(component.Name, (int)RepositoryTypes.Component, (int)RepositoryTypes.Component);
                tComponentSub.Name = component.Name;

                tComponents.Nodes.Add(tComponentSub);
            }
            tNodeTest.Nodes.Add(tComponents);

            // Pages subitems
            TreeNode tPages = new TreeNode(RepositoryTypes.Pages.ToString(), (int)RepositoryTypes.Pages, (int)RepositoryTypes.Pages);
            tPages.Name = RepositoryTypes.Pages.ToString();
            foreach (ObjectRepositoryPage page in objectRepository.GetOrderedListOfPages())
            {
                TreeNode tPageSub = new TreeNode(page.Name, (int)RepositoryTypes.Page, (int)RepositoryTypes.Page);
                tPageSub.Name = page.Name;

                tPages.Nodes.Add(tPageSub);
            }
            tNodeTest.Nodes.Add(tPages);

            // Report Content
            string reportText = "Repository Report";
            TreeNode tNodeReport = new TreeNode(reportText, (int)RepositoryTypes.Report, (int)RepositoryTypes.Report);
            // This node's Name key is its display text, so SelectNodeByKey can find it by
            // "Repository Report".
            tNodeReport.Name = reportText;
            tNodeTest.Nodes.Add(tNodeReport);

            // Add content to tree view.
            this.treeViewCtrl.Nodes.Add(tNodeTest);
            // The root is expanded after it joins the control, so every group shows its items.
            tNodeTest.ExpandAll();
        }

        internal void SelectTreeViewControl()
        {
            this.treeViewCtrl.Select();
        }

        /// <summary>
        /// Nodes built by UpdateTreeView set Name but never Tag, so for those nodes this returns
        /// null.
        /// </summary>
        internal string GetSelectedNodeTag()
        {
            if (this.treeViewCtrl.SelectedNode == null) return null;
            if (this.treeViewCtrl.SelectedNode.Tag == null) return null;

            return this.treeViewCtrl.SelectedNode.Tag.ToString();
        }

        internal string GetSelectedNodeText()
        {
            if (this.treeViewCtrl.SelectedNode == null) return null;

            return this.treeViewCtrl.SelectedNode.Text;
        }

        /// <summary>
        /// Returns -1 when nothing is selected. For nodes built here, it returns the
        /// RepositoryTypes value as an int.
        /// </summary>
        internal int GetSelectedNodeImageIndex()
        {
            if (this.treeViewCtrl.SelectedNode == null) return -1;

            return this.treeViewCtrl.SelectedNode.ImageIndex;
        }

        /// <summary>
        /// Matches the key against node Name values at all levels. When several nodes share a name,
        /// for example a menu and a page both named "Home", only the first match returned is
        /// selected. When nothing matches, the selection is unchanged but the tree still takes
        /// focus.
        /// </summary>
        internal void SelectNodeByKey(string key)
        {
            if (this.treeViewCtrl.Nodes.Count == 0) return;

            // Select the first entry node returned in the list.
            TreeNode[] treeNodes = this.treeViewCtrl.Nodes.Find(key, true);
            if (treeNodes.Length > 0)
            {
                this.treeViewCtrl.SelectedNode = treeNodes[0];
            }

            // Focus on the tree control.
            this.treeViewCtrl.Select();
        }
        #endregion Public Methods
    }
}
