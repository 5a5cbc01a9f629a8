/*
 * Shows one object-repository page object as a read-only panel: its name and three identifier
 * fields at the top, a list of its controls or menu methods below, and an optional screenshot in a
 * collapsible lower pane. UpdateView is the single entry point that fills everything from a
 * container and a spider configuration, routing through the setter-only properties to choose which
 * group box and pane are visible. The two UserControlListView instances each wrap a ListView that
 * is rebuilt from scratch on every update, so no rows carry over between containers.
 */
using System.Windows.Forms;
using Renroria.Web.ObjectRepository;
using Renroria.Web.Spider;

namespace FenleLia
{
    public class UserControlContainerView : UserControl
    {
        private System.ComponentModel.IContainer components;
        private GroupBox groupBoxPageObject;
        private GroupBox groupBoxControls;
        private Panel panel;
        private TextBox txtIdentifierLocator;
        private Label lblIdentifierLocator;
        private Label lblIdentifierLocation;
        private Label lblIdentifierTitle;
        private TextBox txtIdentifierLocation;
        private Label lblName;
        private TextBox txtIdentifierTitle;
        private TextBox txtName;
        private SplitContainer splitContainer;
        private GroupBox groupBoxPicture;
        private PictureBox pictureBox;
        private GroupBox groupBoxMenuMethods;
        /// <summary>
        /// Each wrapper exposes its inner ListView through ListViewCtrl and a PanelCtrl that the
        /// Load handler hides.
        /// </summary>
        private UserControlListView listViewCtrlControls;
        private UserControlListView listViewCtrlMethods;

        /// <summary>
        /// The Load handler that hides the list-view panels is attached inside InitializeComponent,
        /// so it needs no wiring here.
        /// </summary>
        public UserControlContainerView()
        {
            InitializeComponent();
        }

        #region Properties

        /// <summary>
        /// These four properties read and write the read-only text boxes directly, so a getter
        /// returns whatever the last UpdateView with a non-null container wrote.
        /// </summary>
        public string ContainerName
        {
            get { return (this.txtName.Text); }
            set { this.txtName.Text = value; }
        }

        public string IdentifierTitle
        {
            get { return (this.txtIdentifierTitle.Text); }
            set { this.txtIdentifierTitle.Text = value; }
        }

        public string IdentifierLocation
        {
            get { return (this.txtIdentifierLocation.Text); }
            set { this.txtIdentifierLocation.Text = value; }
        }

        public string IdentifierLocator
        {
            get { return (this.txtIdentifierLocator.Text); }
            set { this.txtIdentifierLocator.Text = value; }
        }

        /// <summary>
        /// The returned ListView is the live control inside listViewCtrlMethods, so callers
        /// changing it change what this panel shows.
        /// </summary>
        public ListView ListViewMenuMethods
        {
            get { return (this.listViewCtrlMethods.ListViewCtrl); }
        }

        /// <summary>
        /// Like ListViewMenuMethods, this hands out the live inner ListView, and UpdateView clears
        /// it on every call that takes the controls branch.
        /// </summary>
        public ListView ListViewControls
        {
            get { return (this.listViewCtrlControls.ListViewCtrl); }
        }

        /// <summary>
        /// Exactly one of the two group boxes is visible after any set: menu methods for a menu
        /// with no controls, the controls list otherwise. Both share Panel1 with Dock Fill, so
        /// showing both would stack them.
        /// </summary>
        public bool GroupBoxMenuMethods
        {
            // Only a setter exists, so callers cannot read back which list is showing; Show or
            // Hide and the Visible assignment are applied together for each box.
            set
            {
                if (value)
                {
                    this.groupBoxMenuMethods.Show();
                    this.groupBoxMenuMethods.Visible = value;
                    this.groupBoxControls.Hide();
                    this.groupBoxControls.Visible = !value;
                }
                else
                {
                    this.groupBoxMenuMethods.Hide();
                    this.groupBoxMenuMethods.Visible = value;
                    this.groupBoxControls.Show();
                    this.groupBoxControls.Visible = !value;
                }
            }
        }

        /// <summary>
        /// Collapsing Panel2 gives the whole split area to the controls or methods list when there
        /// is no screenshot.
        /// </summary>
        public bool Screenshot
        {
            // Setter only; true un-collapses Panel2 before showing it, false collapses it and
            // hides it.
            set
            {
                if (value)
                {
                    this.splitContainer.Panel2Collapsed = false;
                    this.splitContainer.Panel2.Show();
                    this.splitContainer.Panel2.Visible = value;
                }
                else
                {
                    this.splitContainer.Panel2Collapsed = true;
                    this.splitContainer.Panel2.Hide();
                    this.splitContainer.Panel2.Visible = value;
                }
            }
        }

        public string ScreenshotPath
        {
            // PictureBox loads the image from this location, and the Zoom size mode set in
            // InitializeComponent scales it to fit while keeping its aspect ratio.
            set { this.pictureBox.ImageLocation = value; }
        }

        #endregion

        /// <summary>
        /// Runs when the control is first loaded; the handler is attached in InitializeComponent.
        /// </summary>
        private void UserControlViewContainer_Load(object sender, System.EventArgs e)
        {
            // The list views' own panels are hidden on load, so only the lists themselves are
            // shown in this view.
            this.listViewCtrlControls.PanelCtrl.Visible = false;
            this.listViewCtrlMethods.PanelCtrl.Visible = false;
        }

        /// <summary>
        /// When container is non-null, configuration must also be non-null, because its screenshots
        /// path is read before any list is built.
        /// </summary>
        public void UpdateView(ObjectRepositoryContainer container, SpiderConfiguration configuration)
        {
            // A null container leaves every field, list and picture showing the previous page
            // object unchanged.
            if (container != null)
            {
                this.ContainerName = container.Name;
                this.IdentifierTitle = container.IdentifierTitle;
                this.IdentifierLocation = container.IdentifierLocation;
                this.IdentifierLocator = container.IdentifierLocator;

                // The file name is the container name plus ".png", so two containers with the same
                // name share one screenshot; a name with characters invalid in a path makes
                // Path.Combine or File.Exists fail or report no file.
                string path = System.IO.Path.Combine(configuration.GetScreenshotsPath(), container.Name + ".png");
                // For a container named Login the file looked up is Login.png inside the
                // screenshots folder; only an existing file expands the picture pane.
                if (System.IO.File.Exists(path))
                {
                    // Screenshot is set before ScreenshotPath so the picture pane is expanded
                    // before the image location changes; when no file exists the old ImageLocation
                    // stays set but the pane is collapsed.
                    this.Screenshot = true;
                    this.ScreenshotPath = path;
                }
                else
                    this.Screenshot = false;

                // The exact type check means subclasses of ObjectRepositoryMenu take the controls
                // branch, and a menu that has any controls is shown as a plain container with its
                // menu methods hidden.
                if (container.GetType() == typeof(ObjectRepositoryMenu) && container.ListOfControls.Count == 0)
                {
                    this.GroupBoxMenuMethods = true;

                    ObjectRepositoryMenu menu = (ObjectRepositoryMenu)container;
                    // ListView.Clear removes columns as well as items, so the columns must be
                    // added again after it on every update or the details view shows nothing.
                    this.ListViewMenuMethods.Clear();
                    this.ListViewMenuMethods.FullRowSelect = true;
                    this.ListViewMenuMethods.View = System.Windows.Forms.View.Details;
                    this.ListViewMenuMethods.Columns.Add("Name", 150, HorizontalAlignment.Left);
                    this.ListViewMenuMethods.Columns.Add("Type", 100, HorizontalAlignment.Left);
                    this.ListViewMenuMethods.Columns.Add("Path", 250, HorizontalAlignment.Left);
                    this.ListViewMenuMethods.Columns.Add("Target", 150, HorizontalAlignment.Left);

                    // Each method becomes one row whose values follow the column order Name, Type,
                    // Path, Target added just above.
                    foreach (ObjectRepositoryMenuMethod method in menu.ListOfMenuMethods)
                    {
                        // The Type column always reads "WebMenu" because menu methods carry no
                        // type of their own here.
                        this.ListViewMenuMethods.Items.Add(new ListViewItem(new string[] {
                            method.Name, "WebMenu", method.Path, method.Target } ));
                    }
                }
                else
                {
                    this.GroupBoxMenuMethods = false;

                    // Clear drops the previous container's rows and columns alike, so the five
                    // columns below are re-created each time.
                    this.ListViewControls.Clear();
                    this.ListViewControls.FullRowSelect = true;
                    this.ListViewControls.View = System.Windows.Forms.View.Details;
                    this.ListViewControls.Columns.Add("Name", 150, HorizontalAlignment.Left);
                    this.ListViewControls.Columns.Add("Type", 100, HorizontalAlignment.Left);
                    this.ListViewControls.Columns.Add("Locator", 250, HorizontalAlignment.Left);
                    this.ListViewControls.Columns.Add("Target", 150, HorizontalAlignment.Left);
                    this.ListViewControls.Columns.Add("Ignore", 60, HorizontalAlignment.Left);

                    // Each control becomes one row in column order Name, Type, Locator, Target,
                    // Ignore; the Ignore value goes into the row exactly as the control holds it.
                    foreach (ObjectRepositoryControl control in container.ListOfControls)
                    {
                        this.ListViewControls.Items.Add(new ListViewItem(new string[] {
                        control.Name, control.Type, control.Locator, control.Target, control.Ignore } ));
                    }
                }
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Components created by the designer are disposed only on explicit disposal, not from
            // a finalizer.
            if (disposing && (components != null))
                components.Dispose();
            
            // The base UserControl disposes its child controls, which covers everything built in
            // InitializeComponent.
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the control tree with layout suspended and the split container and picture box in
        /// BeginInit until every property is set. Order of Controls.Add matters for docking: in
        /// groupBoxPageObject the panel is added after the split container, so WinForms docks it
        /// first at the top and the Fill split container takes the space below. Both list group
        /// boxes sit in Panel1 with Dock Fill, which is why only one may be visible at a time.
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBoxPageObject = new GroupBox();
            this.splitContainer = new SplitContainer();
            this.groupBoxControls = new GroupBox();
            this.groupBoxMenuMethods = new GroupBox();
            this.groupBoxPicture = new GroupBox();
            this.pictureBox = new PictureBox();
            this.panel = new Panel();
            this.txtIdentifierLocator = new TextBox();
            this.lblIdentifierLocator = new Label();
            this.lblIdentifierLocation = new Label();
            this.lblIdentifierTitle = new Label();
            this.txtIdentifierLocation = new TextBox();
            this.lblName = new Label();
            this.txtIdentifierTitle = new TextBox();
            this.txtName = new TextBox();
            this.listViewCtrlControls = new UserControlListView();
            this.listViewCtrlMethods = new UserControlListView();
            this.groupBoxPageObject.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer)).BeginInit();
            this.splitContainer.Panel1.SuspendLayout();
            this.splitContainer.Panel2.SuspendLayout();
            this.splitContainer.SuspendLayout();
            this.groupBoxControls.SuspendLayout();
            this.groupBoxMenuMethods.SuspendLayout();
            this.groupBoxPicture.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox)).BeginInit();
            this.panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBoxPageObject
            // 
            this.groupBoxPageObject.Controls.Add(this.splitContainer);
            this.groupBoxPageObject.Controls.Add(this.panel);
            this.groupBoxPageObject.Dock = DockStyle.Fill;
            this.groupBoxPageObject.Location = new System.Drawing.Point(0, 0);
            this.groupBoxPageObject.Name = "groupBoxPageObject";
            this.groupBoxPageObject.Padding = new Padding(8);
            this.groupBoxPageObject.Size = new System.Drawing.Size(694, 540);
            this.groupBoxPageObject.TabIndex = 101;
            this.groupBoxPageObject.TabStop = false;
            this.groupBoxPageObject.Text = "Page Object";
            // 
            // splitContainer
            // 
            this.splitContainer.Dock = DockStyle.Fill;
            this.splitContainer.Location = new System.Drawing.Point(8, 162);
            this.splitContainer.Name = "splitContainer";
            this.splitContainer.Orientation = Orientation.Horizontal;
            this.splitContainer.Panel1.Controls.Add(this.groupBoxControls);
            this.splitContainer.Panel1.Controls.Add(this.groupBoxMenuMethods);
            this.splitContainer.Panel2.Controls.Add(this.groupBoxPicture);
            this.splitContainer.Size = new System.Drawing.Size(678, 370);
            this.splitContainer.SplitterDistance = 184;
            this.splitContainer.TabIndex = 6;
            // 
            // groupBoxControls
            // 
            this.groupBoxControls.Controls.Add(this.listViewCtrlControls);
            this.groupBoxControls.Dock = DockStyle.Fill;
            this.groupBoxControls.Location = new System.Drawing.Point(0, 0);
            this.groupBoxControls.Name = "groupBoxControls";
            this.groupBoxControls.Padding = new Padding(8);
            this.groupBoxControls.Size = new System.Drawing.Size(678, 184);
            this.groupBoxControls.TabIndex = 4;
            this.groupBoxControls.TabStop = false;
            this.groupBoxControls.Text = "Controls";
            // 
            // groupBoxMenuMethods
            // 
            this.groupBoxMenuMethods.Controls.Add(this.listViewCtrlMethods);
            this.groupBoxMenuMethods.Dock = DockStyle.Fill;
            this.groupBoxMenuMethods.Location = new System.Drawing.Point(0, 0);
            this.groupBoxMenuMethods.Name = "groupBoxMenuMethods";
            this.groupBoxMenuMethods.Padding = new Padding(8);
            this.groupBoxMenuMethods.Size = new System.Drawing.Size(678, 184);
            this.groupBoxMenuMethods.TabIndex = 7;
            this.groupBoxMenuMethods.TabStop = false;
            this.groupBoxMenuMethods.Text = "Controls";
            // 
            // groupBoxPicture
            // 
            this.groupBoxPicture.Controls.Add(this.pictureBox);
            this.groupBoxPicture.Dock = DockStyle.Fill;
            this.groupBoxPicture.Location = new System.Drawing.Point(0, 0);
            this.groupBoxPicture.Name = "groupBoxPicture";
            this.groupBoxPicture.Padding = new Padding(8);
            this.groupBoxPicture.Size = new System.Drawing.Size(678, 182);
            this.groupBoxPicture.TabIndex = 5;
            this.groupBoxPicture.TabStop = false;
            this.groupBoxPicture.Text = "Picture";
            // 
            // pictureBox
            // 
            this.pictureBox.Dock = DockStyle.Fill;
            this.pictureBox.Location = new System.Drawing.Point(8, 21);
            this.pictureBox.Name = "pictureBox";
            this.pictureBox.Size = new System.Drawing.Size(662, 153);
            this.pictureBox.SizeMode = PictureBoxSizeMode.Zoom;
            this.pictureBox.TabIndex = 0;
            this.pictureBox.TabStop = false;
            // 
            // panel
            // 
            this.panel.Controls.Add(this.txtIdentifierLocator);
            this.panel.Controls.Add(this.lblIdentifierLocator);
            this.panel.Controls.Add(this.lblIdentifierLocation);
            this.panel.Controls.Add(this.lblIdentifierTitle);
            this.panel.Controls.Add(this.txtIdentifierLocation);
            this.panel.Controls.Add(this.lblName);
            this.panel.Controls.Add(this.txtIdentifierTitle);
            this.panel.Controls.Add(this.txtName);
            this.panel.Dock = DockStyle.Top;
            this.panel.Location = new System.Drawing.Point(8, 21);
            this.panel.Name = "panel";
            this.panel.Padding = new Padding(8);
            this.panel.Size = new System.Drawing.Size(678, 141);
            this.panel.TabIndex = 0;
            // 
            // txtIdentifierLocator
            // 
            this.txtIdentifierLocator.Location = new System.Drawing.Point(147, 102);
            this.txtIdentifierLocator.Name = "txtIdentifierLocator";
            this.txtIdentifierLocator.ReadOnly = true;
            this.txtIdentifierLocator.Size = new System.Drawing.Size(499, 20);
            this.txtIdentifierLocator.TabIndex = 3;
            // 
            // lblIdentifierLocator
            // 
            this.lblIdentifierLocator.AutoSize = true;
            this.lblIdentifierLocator.Location = new System.Drawing.Point(10, 105);
            this.lblIdentifierLocator.Name = "lblIdentifierLocator";
            this.lblIdentifierLocator.Size = new System.Drawing.Size(86, 13);
            this.lblIdentifierLocator.TabIndex = 2;
            this.lblIdentifierLocator.Text = "Identifier Locator";
            // 
            // lblIdentifierLocation
            // 
            this.lblIdentifierLocation.AutoSize = true;
            this.lblIdentifierLocation.Location = new System.Drawing.Point(10, 77);
            this.lblIdentifierLocation.Name = "lblIdentifierLocation";
            this.lblIdentifierLocation.Size = new System.Drawing.Size(91, 13);
            this.lblIdentifierLocation.TabIndex = 3;
            this.lblIdentifierLocation.Text = "Identifier Location";
            // 
            // lblIdentifierTitle
            // 
            this.lblIdentifierTitle.AutoSize = true;
            this.lblIdentifierTitle.Location = new System.Drawing.Point(10, 49);
            this.lblIdentifierTitle.Name = "lblIdentifierTitle";
            this.lblIdentifierTitle.Size = new System.Drawing.Size(70, 13);
            this.lblIdentifierTitle.TabIndex = 4;
            this.lblIdentifierTitle.Text = "Identifier Title";
            // 
            // txtIdentifierLocation
            // 
            this.txtIdentifierLocation.Location = new System.Drawing.Point(147, 74);
            this.txtIdentifierLocation.Name = "txtIdentifierLocation";
            this.txtIdentifierLocation.ReadOnly = true;
            this.txtIdentifierLocation.Size = new System.Drawing.Size(499, 20);
            this.txtIdentifierLocation.TabIndex = 2;
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(10, 21);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(35, 13);
            this.lblName.TabIndex = 5;
            this.lblName.Text = "Name";
            // 
            // txtIdentifierTitle
            // 
            this.txtIdentifierTitle.Location = new System.Drawing.Point(147, 46);
            this.txtIdentifierTitle.Name = "txtIdentifierTitle";
            this.txtIdentifierTitle.ReadOnly = true;
            this.txtIdentifierTitle.Size = new System.Drawing.Size(499, 20);
            this.txtIdentifierTitle.TabIndex = 1;
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(147, 18);
            this.txtName.Name = "txtName";
            this.txtName.ReadOnly = true;
            this.txtName.Size = new System.Drawing.Size(499, 20);
            this.txtName.TabIndex = 0;
            // 
            // listViewCtrlControls
            // 
            this.listViewCtrlControls.Dock = DockStyle.Fill;
            this.listViewCtrlControls.Location = new System.Drawing.Point(8, 21);
            this.listViewCtrlControls.Name = "listViewCtrlControls";
            this.listViewCtrlControls.Size = new System.Drawing.Size(662, 155);
            this.listViewCtrlControls.TabIndex = 0;
            // 
            // listViewCtrlMethods
            // 
            this.listViewCtrlMethods.Dock = DockStyle.Fill;
            this.listViewCtrlMethods.Location = new System.Drawing.Point(8, 21);
            this.listViewCtrlMethods.Name = "listViewCtrlMethods";
            this.listViewCtrlMethods.Size = new System.Drawing.Size(662, 155);
            this.listViewCtrlMethods.TabIndex = 1;
            // 
            // UserControlContainerView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.groupBoxPageObject);
            this.DoubleBuffered = true;
            this.Margin = new Padding(2);
            this.Name = "ContainerViewCtrl";
            this.Size = new System.Drawing.Size(694, 540);
            this.Load += new System.EventHandler(this.UserControlViewContainer_Load);
            this.groupBoxPageObject.ResumeLayout(false);
            this.splitContainer.Panel1.ResumeLayout(false);
            this.splitContainer.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer)).EndInit();
            this.splitContainer.ResumeLayout(false);
            this.groupBoxControls.ResumeLayout(false);
            this.groupBoxMenuMethods.ResumeLayout(false);
            this.groupBoxPicture.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox)).EndInit();
            this.panel.ResumeLayout(false);
            this.panel.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
