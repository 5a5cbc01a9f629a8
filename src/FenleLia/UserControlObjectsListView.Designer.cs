using System;
using System.Linq;
using System.Windows.Forms;

namespace FenleLia
{
    partial class UserControlObjectsListView
    {
        private System.ComponentModel.IContainer components = null;

        private FenleLia.UserControlListView userControlListView;

        public event OnAddListViewItemHandler OnAddListViewItem;

        public event OnEditListViewItemHandler OnEditListViewItem;

        public event OnDeleteListViewItemHandler OnDeleteListViewItem;

        public delegate void OnAddListViewItemHandler();

        public delegate void OnEditListViewItemHandler();

        public delegate void OnDeleteListViewItemHandler();

        /// <summary>
        /// Returns the references to ListView control.
        /// </summary>
        public ListView ListViewCtrl
        {
            get
            {
                return this.userControlListView.ListViewCtrl;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void UserControlObjectsListView_Load(System.Object sender, System.EventArgs e)
        {
            this.userControlListView.OnAddListViewItem += new UserControlListView.OnAddListViewItemHandler(this.AddListViewItemMethod);
            this.userControlListView.OnEditListViewItem += new UserControlListView.OnEditListViewItemHandler(this.EditListViewItemMethod);
            this.userControlListView.OnDeleteListViewItem += new UserControlListView.OnDeleteListViewItemHandler(this.DeleteListViewItemMethod);
        }

        private void AddListViewItemMethod()
        {
            if (OnAddListViewItem != null)
            {
                OnAddListViewItem();
            }
        }

        private void EditListViewItemMethod()
        {
            if (OnEditListViewItem != null)
            {
                OnEditListViewItem();
            }
        }

        private void DeleteListViewItemMethod()
        {
            if (OnDeleteListViewItem != null)
            {
                OnDeleteListViewItem();
            }
        }

        public void UpdateListViewByRepository(Renroria.Web.ObjectRepository.GenericObjectRepository objectRepository, Int32 repositoryType)
        {
            this.userControlListView.Visible = false;

            this.userControlListView.PanelCtrl.Visible = true;
            this.userControlListView.SortUpCtrl.Visible = false;
            this.userControlListView.SortDownCtrl.Visible = false;
            this.userControlListView.AddCtrl.Visible = true;
            this.userControlListView.EditCtrl.Visible = true;
            this.userControlListView.DeleteCtrl.Visible = true;

            if (repositoryType == (Int32)RepositoryTypes.Repository)
            {
                this.userControlListView.AddCtrl.Visible = false;
            }

            this.userControlListView.ListViewCtrl.Items.Clear();
            this.userControlListView.ListViewCtrl.Columns.Clear();
            this.userControlListView.ListViewCtrl.Columns.Add("Name", 320, HorizontalAlignment.Left);
            this.userControlListView.ListViewCtrl.Columns.Add("Type", 150, HorizontalAlignment.Left);
            this.userControlListView.ListViewCtrl.Columns.Add("Number of Controls", 150, HorizontalAlignment.Left);

            Int32 listViewWidth = this.userControlListView.ListViewCtrl.Size.Width;
            this.userControlListView.ListViewCtrl.Columns[0].Width = listViewWidth - this.userControlListView.ListViewCtrl.Columns[1].Width - this.userControlListView.ListViewCtrl.Columns[2].Width - 25;

            if ((repositoryType == (Int32)RepositoryTypes.Repository) || (repositoryType == (Int32)RepositoryTypes.Menus))
            {
                foreach (Renroria.Web.ObjectRepository.ObjectRepositoryMenu objectRepository_Menu in objectRepository.GetOrderedListOfMenus())
                {
                    ListViewItem listViewItem = new ListViewItem(objectRepository_Menu.Name);
                    listViewItem.SubItems.Add(RepositoryTypes.Menu.ToString());
                    listViewItem.SubItems.Add((objectRepository_Menu.ListOfMenuMethods.Count + objectRepository_Menu.ListOfControls.Count).ToString());
                    listViewItem.ImageIndex = 5;
                    this.userControlListView.ListViewCtrl.Items.Add(listViewItem);
                }
            }
            if ((repositoryType == (Int32)RepositoryTypes.Repository) || (repositoryType == (Int32)RepositoryTypes.Components))
            {
                foreach (Renroria.Web.ObjectRepository.ObjectRepositoryComponent objectRepository_Component in objectRepository.GetOrderedListOfComponents())
                {
                    ListViewItem listViewItem = new ListViewItem(objectRepository_Component.Name);
                    listViewItem.SubItems.Add(RepositoryTypes.Component.ToString());
                    listViewItem.SubItems.Add((objectRepository_Component.ListOfControls.Count).ToString());
                    listViewItem.ImageIndex = 6;
                    this.userControlListView.ListViewCtrl.Items.Add(listViewItem);
                }
            }
            if ((repositoryType == (Int32)RepositoryTypes.Repository) || (repositoryType == (Int32)RepositoryTypes.Pages))
            {
                foreach (Renroria.Web.ObjectRepository.ObjectRepositoryPage objectRepository_Page in objectRepository.GetOrderedListOfPages())
                {
                    ListViewItem listViewItem = new ListViewItem(objectRepository_Page.Name);
                    listViewItem.SubItems.Add(RepositoryTypes.Page.ToString());
                    listViewItem.SubItems.Add((objectRepository_Page.ListOfControls.Count).ToString());
                    listViewItem.ImageIndex = 7;
                    this.userControlListView.ListViewCtrl.Items.Add(listViewItem);
                }
            }

            this.userControlListView.Visible = true;
        }

        public void UpdateListViewByDirectory(String directory)
        {
            this.userControlListView.Visible = false;
            this.userControlListView.PanelCtrl.Visible = false;

            if (!String.IsNullOrEmpty(directory))
            {
                this.userControlListView.ListViewCtrl.Hide();
                this.userControlListView.ListViewCtrl.Items.Clear();
                this.userControlListView.ListViewCtrl.Columns.Clear();
                this.userControlListView.ListViewCtrl.View = View.Details;
                this.userControlListView.ListViewCtrl.FullRowSelect = true;
                this.userControlListView.ListViewCtrl.Columns.Add("Name", 320, HorizontalAlignment.Left);
                this.userControlListView.ListViewCtrl.Columns.Add("Date modified", 150, HorizontalAlignment.Left);
                this.userControlListView.ListViewCtrl.Columns.Add("Size", 150, HorizontalAlignment.Left);

                Int32 listViewWidth = this.userControlListView.ListViewCtrl.Size.Width;
                this.userControlListView.ListViewCtrl.Columns[0].Width = listViewWidth - this.userControlListView.ListViewCtrl.Columns[1].Width - this.userControlListView.ListViewCtrl.Columns[2].Width - 25;

                if (System.IO.Directory.Exists(directory))
                {
                    foreach (String sourceFile in (System.IO.Directory.GetFiles(directory, "*.cs", System.IO.SearchOption.TopDirectoryOnly)).ToList())
                    {
                        System.IO.FileInfo fileInfo = new System.IO.FileInfo(sourceFile);

                        Int64 size = fileInfo.Length;
                        DateTime lastModified = fileInfo.LastWriteTime;

                        String size_KB = "1 KB";
                        if (size >= 1000)
                        {
                            size = (size / 1000);
                            size_KB = String.Format("{0} KB", size);
                        }

                        ListViewItem listViewItem = new ListViewItem(System.IO.Path.GetFileName(sourceFile));
                        listViewItem.SubItems.Add(lastModified.ToString("MM-dd-yyyy HH:mm"));
                        listViewItem.SubItems.Add(size_KB);
                        this.userControlListView.ListViewCtrl.Items.Add(listViewItem);
                    }
                }
                this.userControlListView.ListViewCtrl.Show();
            }
            this.userControlListView.Visible = true;
        }

        public void UpdateListViewByTestDirectory(String directory)
        {
            this.userControlListView.Visible = false;
            this.userControlListView.PanelCtrl.Visible = false;

            if (!String.IsNullOrEmpty(directory))
            {
                this.userControlListView.ListViewCtrl.Hide();
                this.userControlListView.ListViewCtrl.Items.Clear();
                this.userControlListView.ListViewCtrl.Columns.Clear();
                this.userControlListView.ListViewCtrl.View = View.Details;
                this.userControlListView.ListViewCtrl.FullRowSelect = true;
                this.userControlListView.ListViewCtrl.Columns.Add("Name", 320, HorizontalAlignment.Left);
                this.userControlListView.ListViewCtrl.Columns.Add("Category", 150, HorizontalAlignment.Left);
                this.userControlListView.ListViewCtrl.Columns.Add("Tests", 150, HorizontalAlignment.Left);

                Int32 listViewWidth = this.userControlListView.ListViewCtrl.Size.Width;
                this.userControlListView.ListViewCtrl.Columns[0].Width = listViewWidth - this.userControlListView.ListViewCtrl.Columns[1].Width - this.userControlListView.ListViewCtrl.Columns[2].Width - 25;

                if (System.IO.Directory.Exists(directory))
                {
                    foreach (String sourceFile in (System.IO.Directory.GetFiles(directory, "*.cs", System.IO.SearchOption.AllDirectories)).OrderBy(f => f).ToList())
                    {
                        String fileText = FrameworkManagerProject.ReadFile(sourceFile);

                        if (Utilities.NunitTestUtilities.IsNunitTestClass(fileText))
                        {
                            String testClassName = Utilities.NunitTestUtilities.GetTestClassName(fileText);
                            String testCategory = Utilities.NunitTestUtilities.GetLastTestCategory(fileText);
                            String testNumberOfTests = Utilities.NunitTestUtilities.GetTestNumberOfTests(fileText).ToString();

                            ListViewItem listViewItem = new ListViewItem(testClassName);
                            listViewItem.SubItems.Add(testCategory);
                            listViewItem.SubItems.Add(testNumberOfTests);
                            this.userControlListView.ListViewCtrl.Items.Add(listViewItem);
                        }
                    }
                }
                this.userControlListView.ListViewCtrl.Show();
            }
            this.userControlListView.Visible = true;
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.userControlListView = new FenleLia.UserControlListView();
            this.SuspendLayout();
            // 
            // userControlListView
            // 
            this.userControlListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.userControlListView.Location = new System.Drawing.Point(0, 0);
            this.userControlListView.Name = "userControlListView";
            this.userControlListView.Size = new System.Drawing.Size(500, 500);
            this.userControlListView.TabIndex = 0;
            this.Load += UserControlObjectsListView_Load;
            // 
            // UserControlObjectsListView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.userControlListView);
            this.Name = "UserControlObjectsListView";
            this.Size = new System.Drawing.Size(500, 500);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
