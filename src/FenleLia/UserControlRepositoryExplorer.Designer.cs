namespace FenleLia
{
    partial class UserControlRepositoryExplorer
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TreeView treeViewCtrl;
        private System.Windows.Forms.ImageList imageListRepository;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem repositoryContextMenuAdd;
        private System.Windows.Forms.ToolStripMenuItem repositoryContextMenuDelete;
        private System.Windows.Forms.ToolStripMenuItem repositoryContextMenuEdit;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem repositoryContextMenuClearAll;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserControlRepositoryExplorer));
            this.treeViewCtrl = new System.Windows.Forms.TreeView();
            this.imageListRepository = new System.Windows.Forms.ImageList(this.components);
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.repositoryContextMenuAdd = new System.Windows.Forms.ToolStripMenuItem();
            this.repositoryContextMenuEdit = new System.Windows.Forms.ToolStripMenuItem();
            this.repositoryContextMenuDelete = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.repositoryContextMenuClearAll = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStrip1.SuspendLayout();
            this.SuspendLayout();

            // 
            // treeViewCtrl
            // 
            this.treeViewCtrl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeViewCtrl.ImageIndex = 0;
            this.treeViewCtrl.ImageList = imageListRepository;
            this.treeViewCtrl.Location = new System.Drawing.Point(0, 0);
            this.treeViewCtrl.Name = "treeViewCtrl";
            this.treeViewCtrl.SelectedImageIndex = 0;
            this.treeViewCtrl.Size = new System.Drawing.Size(250, 400);
            this.treeViewCtrl.TabIndex = 0;
            this.treeViewCtrl.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.OnAfterSelectTreeView);
            this.treeViewCtrl.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.TreeViewCtrl_NodeMouseClick);

            // 
            // imageListRepository
            // 
            this.imageListRepository.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListRepository.ImageStream")));
            this.imageListRepository.TransparentColor = System.Drawing.Color.Transparent;
            this.imageListRepository.Images.SetKeyName(0, "Database.png");
            this.imageListRepository.Images.SetKeyName(1, "ReportProjectWizard_16x.png");
            this.imageListRepository.Images.SetKeyName(2, "Folder.png");
            this.imageListRepository.Images.SetKeyName(3, "Folder.png");
            this.imageListRepository.Images.SetKeyName(4, "Folder.png");
            this.imageListRepository.Images.SetKeyName(5, "Menu.png");
            this.imageListRepository.Images.SetKeyName(6, "Component.png");
            this.imageListRepository.Images.SetKeyName(7, "File.png");

            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.repositoryContextMenuAdd,
            this.repositoryContextMenuEdit,
            this.repositoryContextMenuDelete,
            this.toolStripSeparator1,
            this.repositoryContextMenuClearAll});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.contextMenuStrip1.Size = new System.Drawing.Size(181, 120);

            // 
            // repositoryContextMenuAdd
            // 
            this.repositoryContextMenuAdd.Name = "repositoryContextMenuAdd";
            this.repositoryContextMenuAdd.Size = new System.Drawing.Size(180, 22);
            this.repositoryContextMenuAdd.Text = "Add...";
            this.repositoryContextMenuAdd.Click += new System.EventHandler(this.RepositoryContextMenuAdd_Click);

            // 
            // repositoryContextMenuEdit
            // 
            this.repositoryContextMenuEdit.Name = "repositoryContextMenuEdit";
            this.repositoryContextMenuEdit.Size = new System.Drawing.Size(180, 22);
            this.repositoryContextMenuEdit.Text = "Edit...";
            this.repositoryContextMenuEdit.Click += new System.EventHandler(this.RepositoryContextMenuEdit_Click);

            // 
            // repositoryContextMenuDelete
            // 
            this.repositoryContextMenuDelete.Name = "repositoryContextMenuDelete";
            this.repositoryContextMenuDelete.Size = new System.Drawing.Size(180, 22);
            this.repositoryContextMenuDelete.Text = "Delete...";
            this.repositoryContextMenuDelete.Click += new System.EventHandler(this.RepositoryContextMenuDelete_Click);

            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(177, 6);

            // 
            // repositoryContextMenuClearAll
            // 
            this.repositoryContextMenuClearAll.Name = "repositoryContextMenuClearAll";
            this.repositoryContextMenuClearAll.Size = new System.Drawing.Size(180, 22);
            this.repositoryContextMenuClearAll.Text = "Clear All...";
            this.repositoryContextMenuClearAll.Click += new System.EventHandler(this.RepositoryContextMenuClearAll_Click);

            // 
            // UserControlRepositoryExplorer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.treeViewCtrl);
            this.Name = "UserControlRepositoryExplorer";
            this.Size = new System.Drawing.Size(250, 400);
            this.contextMenuStrip1.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
