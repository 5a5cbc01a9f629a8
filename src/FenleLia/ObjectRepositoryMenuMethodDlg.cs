/*
 * Lets the user edit one menu method in a modal dialog. The caller sets the three properties, and
 * Load copies them into the fields and fills the target list with the repository's page names. OK
 * checks the name and path, writes all three values back and closes with DialogResult.OK, while
 * Cancel leaves the properties as they were.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using FenleLia.Properties;
using Renroria.Web.ObjectRepository;

namespace FenleLia
{
    /// <summary>
    /// Edits one menu method: its name, the menu path it activates (link texts separated by ';')
    /// and the page it leads to.
    /// </summary>
    public class ObjectRepositoryMenuMethodDlg : Form
    {
        private readonly GenericObjectRepository repository;
        private TextBox txtName;
        private TextBox txtPath;
        private ComboBox cboTarget;
        private Button btnOK;
        private Button btnCancel;

        public ObjectRepositoryMenuMethodDlg(GenericObjectRepository repository)
        {
            this.repository = repository;
            InitializeComponent();
        }

        public string MenuMethodName { get; set; }

        public string MenuMethodPath { get; set; }

        public string MenuMethodTarget { get; set; }

        private void ObjectRepositoryMenuMethodDlg_Load(object sender, EventArgs e)
        {
            // This list has no blank entry, but clearing the typed text still leaves an empty
            // target.
            cboTarget.Items.AddRange(repository.GetOrderedListOfPages().Select(p => p.Name).ToArray());
            txtName.Text = MenuMethodName;
            txtPath.Text = MenuMethodPath;
            cboTarget.Text = MenuMethodTarget;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The target is not checked, so a menu method with an empty target is accepted here.
            if (!FrameworkManagerUtilities.IsValidCSharpClass(txtName.Text) || string.IsNullOrWhiteSpace(txtPath.Text))
            {
                MessageBox.Show("The menu method needs a valid name and a path...", Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            MenuMethodName = txtName.Text;
            MenuMethodPath = txtPath.Text;
            MenuMethodTarget = cboTarget.Text;
            this.DialogResult = DialogResult.OK;
        }

        private void InitializeComponent()
        {
            this.txtName = new TextBox();
            this.txtPath = new TextBox();
            this.cboTarget = new ComboBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            FrameworkManagerUtilities.AddRow(this, "Name", this.txtName, 0);
            FrameworkManagerUtilities.AddRow(this, "Path", this.txtPath, 1);
            FrameworkManagerUtilities.AddRow(this, "Target", this.cboTarget, 2);
            this.btnOK.Location = new Point(290, 110);
            this.btnOK.Name = "btnOK";
            this.btnOK.Text = "OK";
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(370, 110);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Text = "Cancel";
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(460, 145);
            this.Controls.AddRange(new Control[] { this.btnOK, this.btnCancel });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ObjectRepositoryMenuMethodDlg";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Edit Menu Method";
            this.Load += new EventHandler(this.ObjectRepositoryMenuMethodDlg_Load);
            this.ResumeLayout(false);
        }
    }
}
