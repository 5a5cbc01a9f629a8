/*
 * Lets the user edit one control definition in a modal dialog. The caller sets the five properties
 * before showing it. Load copies them into the fields and fills the type and target lists. OK
 * checks the fields, writes them back to the properties and closes with DialogResult.OK. Cancel
 * closes without touching the properties, so the caller should read them only after an OK result.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using FenleLia.Properties;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace FenleLia
{
    /// <summary>
    /// Edits one control of a container: its name, type, locator, the page it leads to and
    /// whether its tests are ignored.
    /// </summary>
    public class ObjectRepositoryControlDlg : Form
    {
        private readonly GenericObjectRepository repository;
        private readonly List<string> customControls;
        private TextBox txtName;
        private ComboBox cboType;
        private TextBox txtLocator;
        private ComboBox cboTarget;
        private CheckBox chkIgnored;
        private Button btnOK;
        private Button btnCancel;

        public ObjectRepositoryControlDlg(GenericObjectRepository repository, List<string> customControls)
        {
            this.repository = repository;
            // A null list becomes empty, so the Concat in Load has a sequence to work on.
            this.customControls = customControls ?? new List<string>();
            InitializeComponent();
        }

        public string ControlName { get; set; }

        public string ControlType { get; set; }

        public string ControlLocator { get; set; }

        public string ControlTarget { get; set; }

        public bool Ignored { get; set; }

        /// <summary>
        /// The types are the standard ones and the custom ones; the targets are the pages.
        /// </summary>
        private void ObjectRepositoryControlDlg_Load(object sender, EventArgs e)
        {
            // Standard types come first. Empty names are dropped and duplicates removed, so a
            // custom type that repeats a standard one is listed once.
            cboType.Items.AddRange(GeneratorUtilities.GetListOfStandardControls().Concat(customControls).Where(t => !string.IsNullOrEmpty(t)).Distinct().ToArray());
            // The blank first entry lets the user pick no target, which is then stored as an empty
            // ControlTarget.
            cboTarget.Items.Add("");
            cboTarget.Items.AddRange(repository.GetOrderedListOfPages().Select(p => p.Name).ToArray());
            txtName.Text = ControlName;
            cboType.Text = ControlType;
            txtLocator.Text = ControlLocator;
            cboTarget.Text = ControlTarget;
            chkIgnored.Checked = Ignored;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Target and Ignored are not checked. If a check fails, the dialog stays open and the
            // properties keep their old values.
            if (!FrameworkManagerUtilities.IsValidCSharpClass(txtName.Text) || string.IsNullOrWhiteSpace(cboType.Text) || string.IsNullOrWhiteSpace(txtLocator.Text))
            {
                MessageBox.Show("The control needs a valid name, a type and a locator...", Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            ControlName = txtName.Text;
            ControlType = cboType.Text;
            ControlLocator = txtLocator.Text;
            ControlTarget = cboTarget.Text;
            Ignored = chkIgnored.Checked;
            // Setting DialogResult closes the modal dialog and reports OK to the caller.
            this.DialogResult = DialogResult.OK;
        }

        private void InitializeComponent()
        {
            this.txtName = new TextBox();
            this.cboType = new ComboBox();
            this.txtLocator = new TextBox();
            this.cboTarget = new ComboBox();
            this.chkIgnored = new CheckBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            FrameworkManagerUtilities.AddRow(this, "Name", this.txtName, 0);
            FrameworkManagerUtilities.AddRow(this, "Type", this.cboType, 1);
            FrameworkManagerUtilities.AddRow(this, "Locator", this.txtLocator, 2);
            FrameworkManagerUtilities.AddRow(this, "Target", this.cboTarget, 3);
            this.chkIgnored.Location = new Point(100, 132);
            this.chkIgnored.Name = "chkIgnored";
            this.chkIgnored.Text = "Ignored";
            this.btnOK.Location = new Point(290, 165);
            this.btnOK.Name = "btnOK";
            this.btnOK.Text = "OK";
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(370, 165);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Text = "Cancel";
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(460, 200);
            this.Controls.AddRange(new Control[] { this.chkIgnored, this.btnOK, this.btnCancel });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ObjectRepositoryControlDlg";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Edit Control";
            this.Load += new EventHandler(this.ObjectRepositoryControlDlg_Load);
            this.ResumeLayout(false);
        }
    }
}
