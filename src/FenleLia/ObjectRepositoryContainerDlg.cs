/*
 * Dialog for adding or editing one repository container, titled as a page, component or menu by
 * its type. The caller sets the name, identifier and type properties, fills ListOfControls and
 * ListOfMenuMethods, and then shows the form. On load the properties are copied into text boxes
 * and the lists into list views, and the title and layout are adjusted to the type. Menu types
 * show the menu-method list in place of the control list. Each list view's add and edit actions
 * open ObjectRepositoryControlDlg or ObjectRepositoryMenuMethodDlg and write the result straight
 * into the rows. Only an OK that passes the name check copies the text boxes back into the
 * properties and rebuilds the lists from the rows; Cancel leaves the caller's lists and edited
 * properties as they were.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using FenleLia;
using Renroria.Web.ObjectRepository;

using FenleLia.Properties;

namespace FenleLia
{
    /// <summary>
    /// Represents ObjectRepositoryContainerDlg class
    /// </summary>
    public class ObjectRepositoryContainerDlg : Form
    {
        /// <summary>
        /// Holds the name as it was when the form loaded; ContainerName is overwritten on OK, so
        /// this is the only record of the name before editing.
        /// </summary>
        private string m_originalContainerName;
        private string m_containerName;
        private string m_identifierTitle;
        private string m_identifierLocation;
        private string m_identifierLocator;

        /// <summary>
        /// Both lists are created in the constructor and never replaced, because their setters are
        /// private; the save methods clear and refill these same instances.
        /// </summary>
        private List<ObjectRepositoryControl> m_listOfControls;
        private List<ObjectRepositoryMenuMethod> m_listOfMenuMethods;

        /// <summary>
        /// Filled once in InitializePlaceholders during Load and walked again by btnOK_Click on
        /// each press.
        /// </summary>
        private List<TextBoxPlaceholder> textboxPlaceholders = new List<TextBoxPlaceholder>();

        /// <summary>
        /// Holds a RepositoryTypes value as an int; the singular and plural members of each pair
        /// are treated alike everywhere in this class.
        /// </summary>
        private int m_containerType;

        /// <summary>
        /// Passed unchanged to every ObjectRepositoryControlDlg this form opens; this class never
        /// reads it itself.
        /// </summary>
        private List<string> m_customControls;

        /// <summary>
        /// Not used by this form directly; it is handed to each child dialog the add and edit
        /// actions create.
        /// </summary>
        private GenericObjectRepository m_genericObjectRepository;

        /// <summary>
        /// The repository offers the targets of the controls and menu methods; the caller fills
        /// ListOfControls and ListOfMenuMethods with the container's current entries.
        /// </summary>
        public ObjectRepositoryContainerDlg(GenericObjectRepository repository)
        {
            m_genericObjectRepository = repository;
            // The lists must exist before Load, since InitializeControlsView and
            // InitializeMenuMethodsView enumerate them even when the caller added nothing.
            ListOfControls = new List<ObjectRepositoryControl>();
            ListOfMenuMethods = new List<ObjectRepositoryMenuMethod>();
            InitializeComponent();
        }

        public string OriginalContainerName
        {
            get
            {
                return m_originalContainerName;
            }
            set
            {
                m_originalContainerName = value;
            }
        }
        
        public string ContainerName
        {
            get
            {
                return m_containerName;
            }
            set
            {
                m_containerName = value;
            }
        }

        public string IdentifierTitle
        {
            get
            {
                return m_identifierTitle;
            }
            set
            {
                m_identifierTitle = value;
            }
        }

        public string IdentifierLocation
        {
            get
            {
                return m_identifierLocation;
            }
            set
            {
                m_identifierLocation = value;
            }
        }

        public string IdentifierLocator
        {
            get
            {
                return m_identifierLocator;
            }
            set
            {
                m_identifierLocator = value;
            }
        }

        public List<ObjectRepositoryControl> ListOfControls
        {
            get
            {
                return m_listOfControls;
            }
            private set
            {
                m_listOfControls = value;
            }
        }

        public List<ObjectRepositoryMenuMethod> ListOfMenuMethods
        {
            get
            {
                return m_listOfMenuMethods;
            }
            private set
            {
                m_listOfMenuMethods = value;
            }
        }


        /// <summary>
        /// Compared against casts of RepositoryTypes in Load and btnOK_Click; a value matching none
        /// of the checked members keeps the "Container" title and the control list.
        /// </summary>
        public int ContainerType
        {
            get
            {
                return m_containerType;
            }
            set
            {
                m_containerType = value;
            }
        }

        public List<string> ListOfCustomControls
        {
            get
            {
                return m_customControls;
            }
            set
            {
                m_customControls = value;
            }
        }

        private void ObjectRepositoryContainerDlg_Load(System.Object sender, EventArgs e)
        {
            // Captured before any text box can change ContainerName, so a caller can compare the
            // two after OK to see whether the name changed.
            OriginalContainerName = ContainerName;

            txtName.Text = ContainerName;
            txtIdentifierTitle.Text = IdentifierTitle;
            txtIdentifierLocation.Text = IdentifierLocation;
            txtIdentifierLocator.Text = IdentifierLocator;

            InitializeControlsView();

            InitializePlaceholders();

            // An empty name is taken to mean a new container. For example, "Edit Container"
            // becomes "Add Container", and then "Add Page" for a page type.
            if (string.IsNullOrEmpty(ContainerName))
            {
                this.Text = this.Text.Replace("Edit ", "Add ");
            }

            if (ContainerType == (int)RepositoryTypes.Menu || ContainerType == (int)RepositoryTypes.Menus)
            {
                this.Text = this.Text.Replace("Container", "Menu");
            }
            else if (ContainerType == (int)RepositoryTypes.Component || ContainerType == (int)RepositoryTypes.Components)
            {
                this.Text = this.Text.Replace("Container", "Component");
            }
            else if (ContainerType == (int)RepositoryTypes.Page || ContainerType == (int)RepositoryTypes.Pages)
            {
                this.Text = this.Text.Replace("Container", "Page");
            }

            // Neither group box is shown at once, so the form loses the menu box's height (249 in
            // the designer) and moves down by half of it (124 after integer division). This keeps
            // it centred on the same spot.
            this.Size = new Size(this.Size.Width, this.Size.Height - groupBoxMenuMethods.Size.Height);
            this.Location = new Point(this.Location.X, this.Location.Y + groupBoxMenuMethods.Size.Height / 2);

            // Both boxes are redocked to Fill so that whichever one is visible takes all the space
            // left below the properties panel. The menu box starts hidden from the designer, so
            // the control box shows unless the type is a menu.
            groupBoxMenuMethods.Dock = DockStyle.Fill;
            groupBoxControls.Dock = DockStyle.Fill;

            // The control view was still filled above, so for menus its rows stay hidden but are
            // saved again on OK.
            if (ContainerType == (int)RepositoryTypes.Menu || ContainerType == (int)RepositoryTypes.Menus)
            {
                groupBoxMenuMethods.Visible = true;
                groupBoxControls.Visible = false;

                InitializeMenuMethodsView();
            }
        }

        /// <summary>
        /// Each row gets five subitems in the order Name, Type, Locator, Target, Ignore;
        /// SaveControlsView and SelectEditListViewItem read them by those indexes.
        /// </summary>
        private void InitializeControlsView()
        {
            listViewCtrlControls.ListViewCtrl.Columns.Add("Name", 150, HorizontalAlignment.Left);
            listViewCtrlControls.ListViewCtrl.Columns.Add("Type", 90, HorizontalAlignment.Left);
            listViewCtrlControls.ListViewCtrl.Columns.Add("Locator", 180, HorizontalAlignment.Left);
            listViewCtrlControls.ListViewCtrl.Columns.Add("Target", 140, HorizontalAlignment.Left);
            listViewCtrlControls.ListViewCtrl.Columns.Add("Ignore", 50, HorizontalAlignment.Left);
            foreach (var control in ListOfControls)
            {
                var listviewItem = new ListViewItem(control.Name);
                // The Tag keeps the original control object, so SaveControlsView can update it in
                // place rather than build a new one.
                listviewItem.Tag = control;
                listviewItem.SubItems.Add(control.Type);
                listviewItem.SubItems.Add(control.Locator);
                listviewItem.SubItems.Add(control.Target);
                // The Ignore column shows only the exact text "True" and stays blank for anything
                // else, so the column never holds any other value.
                if (control.Ignore == "True")
                {
                    listviewItem.SubItems.Add(control.Ignore);
                }
                else
                {
                    listviewItem.SubItems.Add("");
                }

                listViewCtrlControls.ListViewCtrl.Items.Add(listviewItem);
            }

            if (listViewCtrlControls.ListViewCtrl.Items.Count > 0)
            {
                listViewCtrlControls.ListViewCtrl.Items[0].Selected = true;
            }

            // The handlers are attached here, on Load, not in the constructor; the add and edit
            // buttons do nothing before the form loads.
            listViewCtrlControls.OnAddListViewItem += ListViewControlsAddAction;
            listViewCtrlControls.OnEditListViewItem += ListViewControlsEditAction;
        }

        /// <summary>
        /// Called only for menu types, so for other types the menu view has no columns and no rows.
        /// </summary>
        private void InitializeMenuMethodsView()
        {
            listViewCtrlMenus.ListViewCtrl.Columns.Add("Name", 150, HorizontalAlignment.Left);
            listViewCtrlMenus.ListViewCtrl.Columns.Add("Type", 90, HorizontalAlignment.Left);
            listViewCtrlMenus.ListViewCtrl.Columns.Add("Path", 180, HorizontalAlignment.Left);
            listViewCtrlMenus.ListViewCtrl.Columns.Add("Target", 140, HorizontalAlignment.Left);
            foreach (var method in ListOfMenuMethods)
            {
                var listviewItem = new ListViewItem(method.Name);
                // The Type column always shows "WebMenu"; SaveMenuMethodsView skips this column
                // when it reads the rows back.
                listviewItem.SubItems.Add("WebMenu");
                listviewItem.SubItems.Add(method.Path);
                listviewItem.SubItems.Add(method.Target);

                // These rows carry no Tag, so SaveMenuMethodsView builds new
                // ObjectRepositoryMenuMethod objects holding only the name, path and target.
                listViewCtrlMenus.ListViewCtrl.Items.Add(listviewItem);
            }

            if (listViewCtrlMenus.ListViewCtrl.Items.Count > 0)
            {
                listViewCtrlMenus.ListViewCtrl.Items[0].Selected = true;
            }

            listViewCtrlMenus.OnAddListViewItem += ListViewMenuMethodsAddAction;
            listViewCtrlMenus.OnEditListViewItem += ListViewMenuMethodsEditAction;
        }




        /// <summary>
        /// Each text box is paired with the sample text shown by TextBoxPlaceholder; the pairs are
        /// kept for btnOK_Click.
        /// </summary>
        private void InitializePlaceholders()
        {
            textboxPlaceholders.Add(new TextBoxPlaceholder(txtName, "NamePage "));
            textboxPlaceholders.Add(new TextBoxPlaceholder(txtIdentifierTitle, "Google "));
            textboxPlaceholders.Add(new TextBoxPlaceholder(txtIdentifierLocation, "/products "));
            textboxPlaceholders.Add(new TextBoxPlaceholder(txtIdentifierLocator, "By.XPath(\"//h1[normalize-space()='Home']\") "));
        }


        /// <summary>
        /// The form closes with DialogResult.OK only when the name passes the check; the OK button
        /// carries no DialogResult of its own, as Mono closes a dialog as soon as one is set.
        /// </summary>
        private void btnOK_Click(System.Object sender, EventArgs e)
        {
            // The placeholders are cleared before any text box is read, and set up again only on
            // the failing path, where the form stays open for another try.
            foreach (var textboxPlaceholder in textboxPlaceholders)
            {
                textboxPlaceholder.Clear();
            }

            // The name must pass FrameworkManagerUtilities.IsValidCSharpClass. The identifier
            // fields are not checked.
            if (!FrameworkManagerUtilities.IsValidCSharpClass(txtName.Text))
            {
                MessageBox.Show("The page object property 'name' contains invalid characters !!", Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);

                // With None set, the form stays open and no property or list has been changed yet.
                this.DialogResult = DialogResult.None;

                foreach (var textboxPlaceholder in textboxPlaceholders)
                {
                    textboxPlaceholder.Initialize();
                }
            }
            else
            {
                ContainerName = txtName.Text;
                IdentifierTitle = txtIdentifierTitle.Text;
                IdentifierLocation = txtIdentifierLocation.Text;
                IdentifierLocator = txtIdentifierLocator.Text;

                // This runs for every type, menus included, so the hidden control rows of a menu
                // are written back as well.
                SaveControlsView();

                if (ContainerType == (int)RepositoryTypes.Menu || ContainerType == (int)RepositoryTypes.Menus)
                {
                    SaveMenuMethodsView();
                }

                this.DialogResult = DialogResult.OK;
            }
        }

        /// <summary>
        /// Rebuilds ListOfControls from the rows, in display order. Because the list is cleared
        /// first, rows deleted in the view also disappear from the list. A row loaded from the list
        /// keeps its control, so what the view does not show (options, maxlength...) stays.
        /// </summary>
        private void SaveControlsView()
        {
            // Rows are read by index 0 to 4; every row added by InitializeControlsView or
            // ListViewControlsAddAction has all five subitems.
            ListOfControls.Clear();

            foreach (ListViewItem listviewItem in listViewCtrlControls.ListViewCtrl.Items)
            {
                ObjectRepositoryControl control = listviewItem.Tag as ObjectRepositoryControl ?? new ObjectRepositoryControl();
                control.Name = listviewItem.SubItems[0].Text;
                control.Type = listviewItem.SubItems[1].Text;
                control.Locator = listviewItem.SubItems[2].Text;
                // An empty Target cell is stored as null, not as an empty string.
                if (string.IsNullOrEmpty(listviewItem.SubItems[3].Text))
                {
                    control.Target = null;
                }
                else
                {
                    control.Target = listviewItem.SubItems[3].Text;
                }
                // Only "True" survives; a blank Ignore cell becomes null on the control.
                if (listviewItem.SubItems[4].Text == "True")
                {
                    control.Ignore = listviewItem.SubItems[4].Text;
                }
                else
                {
                    control.Ignore = null;
                }
                ListOfControls.Add(control);
            }
        }

        /// <summary>
        /// A new row gets no Tag, so SaveControlsView creates a fresh ObjectRepositoryControl for
        /// it, holding only the five shown columns.
        /// </summary>
        private void ListViewControlsAddAction()
        {
            ObjectRepositoryControlDlg objectRepositoryControlDlg = new ObjectRepositoryControlDlg(m_genericObjectRepository, ListOfCustomControls);
            objectRepositoryControlDlg.Text = "Add Control";

            if (objectRepositoryControlDlg.ShowDialog(this) == DialogResult.OK)
            {
                ListViewItem listviewItem = new ListViewItem(objectRepositoryControlDlg.ControlName);

                listviewItem.SubItems.Add(objectRepositoryControlDlg.ControlType);
                listviewItem.SubItems.Add(objectRepositoryControlDlg.ControlLocator);
                listviewItem.SubItems.Add(objectRepositoryControlDlg.ControlTarget);
                // Ignored is compared by its text form, so the row gets "True" or an empty cell,
                // matching the values InitializeControlsView writes.
                if (objectRepositoryControlDlg.Ignored.ToString() == "True")
                {
                    listviewItem.SubItems.Add(objectRepositoryControlDlg.Ignored.ToString());
                }
                else
                {
                    listviewItem.SubItems.Add("");
                }

                listViewCtrlControls.ListViewCtrl.Items.Add(listviewItem);
                ScrollToLastItemListView(listViewCtrlControls.ListViewCtrl);
            }
        }

        /// <summary>
        /// Only the first selected row is edited; with nothing selected the action returns without
        /// opening a dialog.
        /// </summary>
        private void ListViewControlsEditAction()
        {
            if (listViewCtrlControls.ListViewCtrl.SelectedItems.Count == 0)
                return;

            ListViewItem listviewItem = listViewCtrlControls.ListViewCtrl.SelectedItems[0];

            SelectEditListViewItem(listviewItem);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="sender"></param>
        private void SelectEditListViewItem(ListViewItem listviewItem)
        {
            ObjectRepositoryControlDlg objectRepositoryControlDlg = new ObjectRepositoryControlDlg(m_genericObjectRepository, ListOfCustomControls);

            objectRepositoryControlDlg.ControlName = listviewItem.SubItems[0].Text;
            objectRepositoryControlDlg.ControlType = listviewItem.SubItems[1].Text;
            objectRepositoryControlDlg.ControlLocator = listviewItem.SubItems[2].Text;
            objectRepositoryControlDlg.ControlTarget = listviewItem.SubItems[3].Text;
            // A blank cell leaves the dialog's Ignored as it was created. Otherwise the cell can
            // only hold "True", which Boolean.Parse accepts.
            if (!string.IsNullOrEmpty(listviewItem.SubItems[4].Text))
            {
                objectRepositoryControlDlg.Ignored = Boolean.Parse(listviewItem.SubItems[4].Text);
            }

            // The row is changed in place and keeps its Tag, so fields the view does not show stay
            // on the control object when it is saved.
            if (objectRepositoryControlDlg.ShowDialog(this) == DialogResult.OK)
            {
                listviewItem.SubItems[0].Text = objectRepositoryControlDlg.ControlName;
                listviewItem.SubItems[1].Text = objectRepositoryControlDlg.ControlType;
                listviewItem.SubItems[2].Text = objectRepositoryControlDlg.ControlLocator;
                listviewItem.SubItems[3].Text = objectRepositoryControlDlg.ControlTarget;
                if (objectRepositoryControlDlg.Ignored.ToString() == "True")
                {
                    listviewItem.SubItems[4].Text = objectRepositoryControlDlg.Ignored.ToString();
                }
                else
                {
                    listviewItem.SubItems[4].Text = "";
                }
            }
        }

        /// <summary>
        /// Called only for menu types. The list is cleared first, so rows removed from the view
        /// drop out, and the Type column at index 1 is ignored.
        /// </summary>
        private void SaveMenuMethodsView()
        {
            ListOfMenuMethods.Clear();
            foreach (ListViewItem listviewItem in listViewCtrlMenus.ListViewCtrl.Items)
            {
                ObjectRepositoryMenuMethod method = new ObjectRepositoryMenuMethod();
                method.Name = listviewItem.SubItems[0].Text;
                method.Path = listviewItem.SubItems[2].Text;
                method.Target = listviewItem.SubItems[3].Text;

                ListOfMenuMethods.Add(method);
            }
        }

        private void ListViewMenuMethodsAddAction()
        {
            // Rows are built with the same four columns as InitializeMenuMethodsView, the second
            // always "WebMenu".
            ObjectRepositoryMenuMethodDlg objectRepositoryMenuMethodDlg = new ObjectRepositoryMenuMethodDlg(m_genericObjectRepository);
            objectRepositoryMenuMethodDlg.Text = "Add Control";

            if (objectRepositoryMenuMethodDlg.ShowDialog(this) == DialogResult.OK)
            {
                ListViewItem listviewItem = new ListViewItem(objectRepositoryMenuMethodDlg.MenuMethodName);

                listviewItem.SubItems.Add("WebMenu");
                listviewItem.SubItems.Add(objectRepositoryMenuMethodDlg.MenuMethodPath);
                listviewItem.SubItems.Add(objectRepositoryMenuMethodDlg.MenuMethodTarget);

                listViewCtrlMenus.ListViewCtrl.Items.Add(listviewItem);
                ScrollToLastItemListView(listViewCtrlMenus.ListViewCtrl);
            }
        }

        private void ListViewMenuMethodsEditAction()
        {
            if (listViewCtrlMenus.ListViewCtrl.SelectedItems.Count == 0)
                return;

            ListViewItem listviewItem = listViewCtrlMenus.ListViewCtrl.SelectedItems[0];

            // As with controls, only the first selected row is edited.
            SelectMenuMethodsEditListViewItem(listviewItem);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="sender"></param>
        private void SelectMenuMethodsEditListViewItem(ListViewItem listviewItem)
        {
            ObjectRepositoryMenuMethodDlg objectRepositoryMenuMethodDlg = new ObjectRepositoryMenuMethodDlg(m_genericObjectRepository);

            objectRepositoryMenuMethodDlg.MenuMethodName = listviewItem.SubItems[0].Text;
            objectRepositoryMenuMethodDlg.MenuMethodPath = listviewItem.SubItems[2].Text;
            objectRepositoryMenuMethodDlg.MenuMethodTarget = listviewItem.SubItems[3].Text;

            // Only the name, path and target cells are updated; the Type cell keeps "WebMenu".
            if (objectRepositoryMenuMethodDlg.ShowDialog(this) == DialogResult.OK)
            {
                listviewItem.SubItems[0].Text = objectRepositoryMenuMethodDlg.MenuMethodName;
                listviewItem.SubItems[2].Text = objectRepositoryMenuMethodDlg.MenuMethodPath;
                listviewItem.SubItems[3].Text = objectRepositoryMenuMethodDlg.MenuMethodTarget;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="sender"></param>
        private void ScrollToLastItemListView(ListView listView)
        {
            // On an empty list the index is -1 and nothing happens. With 3 rows the index is 2,
            // and that row becomes the only one selected and focused.
            var itemNumber = listView.Items.Count - 1;
            if (itemNumber == -1)
                return;

            listView.SelectedItems.Clear();
            listView.Items[itemNumber].Selected = true;
            listView.Items[itemNumber].Focused = true;
            // Moves keyboard focus to the list view so the new selection is visible.
            listView.Select();
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// 
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The designer docks the properties panel at the top, the menu box below it and the
        /// control box at the bottom; Load later redocks both boxes to Fill. Only the Cancel button
        /// has a DialogResult; OK relies on btnOK_Click.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ObjectRepositoryContainerDlg));
            this.groupBoxProperties = new System.Windows.Forms.GroupBox();
            this.groupBoxMenuMethods = new System.Windows.Forms.GroupBox();
            this.listViewCtrlMenus = new UserControlListView();
            this.groupBoxControls = new System.Windows.Forms.GroupBox();
            this.listViewCtrlControls = new UserControlListView();
            this.panel2 = new System.Windows.Forms.Panel();
            this.txtIdentifierLocator = new System.Windows.Forms.TextBox();
            this.lblIdentifierLocator = new System.Windows.Forms.Label();
            this.lblIdentifierLocation = new System.Windows.Forms.Label();
            this.lblIdentifierTitle = new System.Windows.Forms.Label();
            this.txtIdentifierLocation = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.txtIdentifierTitle = new System.Windows.Forms.TextBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.groupBoxProperties.SuspendLayout();
            this.groupBoxMenuMethods.SuspendLayout();
            this.groupBoxControls.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();

            // 
            // groupBoxProperties
            // 
            this.groupBoxProperties.Controls.Add(this.groupBoxMenuMethods);
            this.groupBoxProperties.Controls.Add(this.groupBoxControls);
            this.groupBoxProperties.Controls.Add(this.panel2);
            this.groupBoxProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBoxProperties.Location = new System.Drawing.Point(8, 8);
            this.groupBoxProperties.Name = "groupBoxProperties";
            this.groupBoxProperties.Padding = new System.Windows.Forms.Padding(8);
            this.groupBoxProperties.Size = new System.Drawing.Size(681, 668);
            this.groupBoxProperties.TabIndex = 99;
            this.groupBoxProperties.TabStop = false;
            this.groupBoxProperties.Text = "Page Object";
                        
            // 
            // groupMenuMethods
            // 
            this.groupBoxMenuMethods.Controls.Add(this.listViewCtrlMenus);
            this.groupBoxMenuMethods.Dock = System.Windows.Forms.DockStyle.Top;
            this.groupBoxMenuMethods.Location = new System.Drawing.Point(8, 162);
            this.groupBoxMenuMethods.Name = "groupMenuMethods";
            this.groupBoxMenuMethods.Padding = new System.Windows.Forms.Padding(8);
            this.groupBoxMenuMethods.Size = new System.Drawing.Size(665, 249);
            this.groupBoxMenuMethods.TabIndex = 10;
            this.groupBoxMenuMethods.TabStop = false;
            this.groupBoxMenuMethods.Text = "Controls";
            this.groupBoxMenuMethods.Visible = false;
            
            // 
            // listViewCtrlMenus
            // 
            this.listViewCtrlMenus.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewCtrlMenus.Location = new System.Drawing.Point(8, 21);
            this.listViewCtrlMenus.Name = "listViewCtrlMenus";
            this.listViewCtrlMenus.Size = new System.Drawing.Size(649, 220);
            this.listViewCtrlMenus.TabIndex = 0;
            
            // 
            // groupBoxControls
            // 
            this.groupBoxControls.Controls.Add(this.listViewCtrlControls);
            this.groupBoxControls.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.groupBoxControls.Location = new System.Drawing.Point(8, 411);
            this.groupBoxControls.Name = "groupBoxControls";
            this.groupBoxControls.Padding = new System.Windows.Forms.Padding(8);
            this.groupBoxControls.Size = new System.Drawing.Size(665, 249);
            this.groupBoxControls.TabIndex = 4;
            this.groupBoxControls.TabStop = false;
            this.groupBoxControls.Text = "Controls";
            
            // 
            // listViewCtrlControls
            // 
            this.listViewCtrlControls.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewCtrlControls.Location = new System.Drawing.Point(8, 21);
            this.listViewCtrlControls.Name = "listViewCtrlControls";
            this.listViewCtrlControls.Size = new System.Drawing.Size(649, 220);
            this.listViewCtrlControls.TabIndex = 1;
            
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.txtIdentifierLocator);
            this.panel2.Controls.Add(this.lblIdentifierLocator);
            this.panel2.Controls.Add(this.lblIdentifierLocation);
            this.panel2.Controls.Add(this.lblIdentifierTitle);
            this.panel2.Controls.Add(this.txtIdentifierLocation);
            this.panel2.Controls.Add(this.lblName);
            this.panel2.Controls.Add(this.txtIdentifierTitle);
            this.panel2.Controls.Add(this.txtName);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel2.Location = new System.Drawing.Point(8, 21);
            this.panel2.Name = "panel2";
            this.panel2.Padding = new System.Windows.Forms.Padding(8);
            this.panel2.Size = new System.Drawing.Size(665, 141);
            this.panel2.TabIndex = 0;
            
            // 
            // txtIdentifierLocator
            // 
            this.txtIdentifierLocator.Location = new System.Drawing.Point(147, 102);
            this.txtIdentifierLocator.Name = "txtIdentifierLocator";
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
            this.txtIdentifierTitle.Size = new System.Drawing.Size(499, 20);
            this.txtIdentifierTitle.TabIndex = 1;
            
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(147, 18);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(499, 20);
            this.txtName.TabIndex = 0;
            
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnOK);
            this.panel1.Controls.Add(this.btnCancel);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(8, 676);
            this.panel1.Name = "panel1";
            this.panel1.Padding = new System.Windows.Forms.Padding(8);
            this.panel1.Size = new System.Drawing.Size(681, 39);
            this.panel1.TabIndex = 12;
            
            // 
            // btnOK
            // 
            this.btnOK.Dock = System.Windows.Forms.DockStyle.Right;
            this.btnOK.Location = new System.Drawing.Point(523, 8);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 16;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Dock = System.Windows.Forms.DockStyle.Right;
            this.btnCancel.Location = new System.Drawing.Point(598, 8);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 17;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            
            // 
            // ObjectRepositoryContainerDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(697, 723);
            this.Controls.Add(this.groupBoxProperties);
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ObjectRepositoryContainerDlg";
            this.Padding = new System.Windows.Forms.Padding(8);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Edit Container";
            this.Load += new System.EventHandler(this.ObjectRepositoryContainerDlg_Load);
            this.groupBoxProperties.ResumeLayout(false);
            this.groupBoxMenuMethods.ResumeLayout(false);
            this.groupBoxControls.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }


        private System.Windows.Forms.GroupBox groupBoxProperties;
        private System.Windows.Forms.GroupBox groupBoxMenuMethods;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.TextBox txtIdentifierLocator;
        private System.Windows.Forms.Label lblIdentifierLocator;
        private System.Windows.Forms.Label lblIdentifierLocation;
        private System.Windows.Forms.Label lblIdentifierTitle;
        private System.Windows.Forms.TextBox txtIdentifierLocation;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.TextBox txtIdentifierTitle;
        private System.Windows.Forms.TextBox txtName;

        private IContainer components;

        /// <summary>
        /// Both are UserControlListView instances; this form uses their ListViewCtrl and their
        /// OnAddListViewItem and OnEditListViewItem events.
        /// </summary>
        private UserControlListView listViewCtrlMenus;
        private UserControlListView listViewCtrlControls;

        private GroupBox groupBoxControls;
        #endregion Windows Form Designer generated code
    }
}
