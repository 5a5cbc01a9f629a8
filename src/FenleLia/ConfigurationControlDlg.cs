/*
 * A modal dialog that edits one web control's type, locator and attributes, filled in by the
 * caller through the properties before it is shown. Load copies those values into the fields and
 * picks the matching combo item, falling back to "WebControlCustom" with the type placed in the
 * name box. Changing the type shows or hides the name row and moves the rows below it. OK clears
 * the placeholders and checks the name, locator and attributes in that order. If all pass, it
 * writes the properties back and closes with DialogResult.OK. Cancel closes through the button's
 * DialogResult and leaves the properties as they were.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using FenleLia.Properties;

namespace FenleLia
{
    /// <summary>
    /// Dialog to configure a control
    /// </summary>
    public class ConfigurationControlDlg : Form
    {
        private System.ComponentModel.IContainer components = null;
        private string _controlType;
        private string _controlCustomType;
        private string _controlLocator;
        private string _controlAttributes;
        /// <summary>
        /// Pairs each text box with sample text. SetPlaceholders fills it on Load, and btnOK_Click
        /// calls Clear on every entry before reading the boxes, then Initialize again when
        /// validation fails.
        /// </summary>
        private List<TextBoxPlaceholder> _placeholdersTextBoxList;

        /// <summary>
        /// The list is created before InitializeComponent and stays empty until Load, which runs
        /// after the caller has had the chance to set the properties.
        /// </summary>
        public ConfigurationControlDlg()
        {
            _placeholdersTextBoxList = new List<TextBoxPlaceholder>();
            InitializeComponent();
        }

        #region Properties

        /// <summary>
        /// Gets or sets the type of the control.
        /// </summary>
        /// <value>
        /// The type of the control.
        /// </value>
        public string ControlType
        {
            // Read by Load to preselect the combo. OK writes either the selected item or the
            // custom name here.
            get
            {
                return this._controlType;
            }
            set
            {
                this._controlType = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the custom.
        /// </summary>
        /// <value>
        /// The type of the custom.
        /// </value>
        public string CustomControlType
        {
            get
            {
                return this._controlCustomType;
            }
            set
            {
                this._controlCustomType = value;
            }
        }

        /// <summary>
        /// Gets or sets the locator.
        /// </summary>
        /// <value>
        /// The locator.
        /// </value>
        public string ControlLocator
        {
            // Copied into the locator box on Load. It is replaced by the box text, untrimmed, only
            // when OK passes validation.
            get
            {
                return this._controlLocator;
            }
            set
            {
                this._controlLocator = value;
            }
        }

        /// <summary>
        /// Gets or sets the attributes.
        /// </summary>
        /// <value>
        /// The attributes.
        /// </value>
        public string ControlAttributes
        {
            // Copied into the attributes box on Load. It is replaced only after validation passes,
            // including with an empty text for WebControlIgnore.
            get
            {
                return this._controlAttributes;
            }
            set
            {
                this._controlAttributes = value;
            }
        }
        #endregion

        /// <summary>
        /// Setting SelectedIndex to 0 first raises cboControlType_SelectedIndexChanged, so the
        /// compact layout for a plain type is applied even when ControlType is empty.
        /// </summary>
        private void ConfigureControlDlg_Load(object sender, EventArgs e)
        {
            // Initialize
            cboControlType.SelectedIndex = 0;
            txtControlLocator.Text = ControlLocator;
            txtControlAttributes.Text = ControlAttributes;

            // Check control type
            if (!string.IsNullOrEmpty(ControlType))
            {
                // The match is exact and case-sensitive. "WebLink" gives index 1, while
                // "WebButtonSpecial" gives -1 and takes the custom branch.
                int index = cboControlType.Items.IndexOf(ControlType);
                if (index >= 0)
                {
                    // Select the control
                    cboControlType.SelectedIndex = index;
                }
                else
                {
                    // Else select a custom one
                    index = cboControlType.Items.IndexOf("WebControlCustom");
                    // "WebControlCustom" is the last item in the designer list, so this is index
                    // 11. Selecting it makes the handler show the name row before its text is set.
                    cboControlType.SelectedIndex = index;
                    txtCustomControlType.Text = ControlType;
                }
            }

            // Set placeholders
            SetPlaceholders();
        }

        /// <summary>
        /// Sets the placeholders.
        /// </summary>
        private void SetPlaceholders()
        {
            // These entries are added after Load has copied the caller's values into the boxes.
            // The samples show the expected forms: a Web-prefixed class name, an XPath, and
            // semicolon-separated names.
            _placeholdersTextBoxList.Add(new TextBoxPlaceholder(txtCustomControlType, "WebButtonSpecial "));
            _placeholdersTextBoxList.Add(new TextBoxPlaceholder(txtControlLocator, "//input[@type='search'] "));
            _placeholdersTextBoxList.Add(new TextBoxPlaceholder(txtControlAttributes, "id;name;value "));
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Reset placeholder
            foreach (TextBoxPlaceholder textBoxPlaceholder in _placeholdersTextBoxList)
            {
                // Runs on every entry before any check or write-back reads the text boxes.
                textBoxPlaceholder.Clear();
            }

            // Verify information
            if (!IsInformationValid())
            {
                // Clearing DialogResult keeps the dialog open. btnOK sets DialogResult.OK only
                // below, once the input is accepted, as Mono closes a dialog as soon as a button's
                // DialogResult is set.
                DialogResult = DialogResult.None;
                // Restores the sample text on every entry so the dialog looks as it did before OK
                // was pressed.
                foreach (TextBoxPlaceholder textBoxPlaceholder in _placeholdersTextBoxList)
                {
                    textBoxPlaceholder.Initialize();
                }
                return;
            }

            // Fill the type control
            if (cboControlType.SelectedItem.ToString() == "WebControlCustom")
            {
                // The custom name was already checked by IsControlNameValid and is stored exactly
                // as typed, without trimming.
                ControlType = txtCustomControlType.Text;
            }
            else
            {
                ControlType = (string)cboControlType.SelectedItem;
            }

            // Fill the values and return
            ControlLocator = txtControlLocator.Text;
            ControlAttributes = txtControlAttributes.Text;
            // For a dialog shown with ShowDialog, setting DialogResult to a value other than None
            // closes it.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Determines whether inputs are valid.
        /// </summary>
        /// <returns>Boolean value indicating if input are valid</returns>
        private bool IsInformationValid()
        {
            // The || operator stops at the first failing check, so the user sees only one error
            // message per OK click.
            if (!IsControlNameValid() || !IsControlLocatorValid() || !IsControlAttributesValid())
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Determines whether the control name is valid.
        /// </summary>
        /// <returns>Boolean value indicating if the control name is valid</returns>
        private bool IsControlNameValid()
        {
            // If control type is special
            if (txtCustomControlType.Visible)
            {
                // The name must not be empty, must start with Web and must be a valid C# class name
                if (string.IsNullOrWhiteSpace(txtCustomControlType.Text) ||
                    !txtCustomControlType.Text.StartsWith("Web") ||
                    !FrameworkManagerUtilities.IsValidCSharpClass(txtCustomControlType.Text))
                {
                    // Whitespace-only text, a name not starting with the case-sensitive "Web" (for
                    // example "webX"), or a name rejected as a C# class name all end up here.
                    MessageBox.Show(@"The Custom Web Control Name property is invalid...",
                        Resources.ApplicationName,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                    return false;
                }
            }
            // When the name row is hidden, the custom text is ignored, even if it holds text from
            // Load.
            return true;
        }

        /// <summary>
        /// Determines whether the control locator is valid.
        /// </summary>
        /// <returns>Boolean value indicating if the control locator is valid</returns>
        private bool IsControlLocatorValid()
        {
            // The locator must be specified
            if (string.IsNullOrEmpty(txtControlLocator.Text))
            {
                // Only an empty text is caught here. A whitespace-only text reaches the loop below
                // as one blank entry.
                MessageBox.Show(@"The property 'Locator' must be specified...",
                    Resources.ApplicationName,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                // Alternatives are split on '|'. For "//a | //b", the entries "//a " and " //b"
                // are trimmed and checked separately. A text made only of separators, such as "|",
                // yields no entries and passes.
                return false;
            }

            // For each XPath
            foreach (string xPathToValidate in txtControlLocator.Text.Split(new char[] { '|' }, StringSplitOptions.RemoveEmptyEntries))
            {
                // If this is an invalid control locator to validate 
                if (!FrameworkManagerUtilities.IsValidXPathLocator(xPathToValidate.Trim()))
                {
                    // Show the error
                    MessageBox.Show(@"The property Locator '" + xPathToValidate.Trim() + @"' is an invalid XPath...",
                        Resources.ApplicationName,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                    // The first invalid entry stops the check, and its trimmed form appears in the
                    // message.
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Determines whether the control attributes is valid.
        /// </summary>
        /// <returns>Boolean value indicating if the control attributes is valid</returns>
        private bool IsControlAttributesValid()
        {
            // If ignore control
            if ((string)cboControlType.SelectedItem == "WebControlIgnore")
            {
                // Check value is empty
                if (string.IsNullOrEmpty(txtControlAttributes.Text))
                {
                    // Ignored controls accept only an empty text; AreAttributesValid is not
                    // consulted for them.
                    return true;
                }

                // Else it is wrong
                MessageBox.Show(@"The property 'Attributes' must be empty for Ignore Controls...",
                    Resources.ApplicationName,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                // The handler disables the box for this type but does not clear it, so text copied
                // in on Load can still lead here.
                return false;
            }

            // Check the attributes
            if (!FrameworkManagerUtilities.AreAttributesValid(txtControlAttributes.Text))
            {
                // The raw text, untrimmed, is what AreAttributesValid judges.
                MessageBox.Show(@"The property Attributes '" + txtControlAttributes.Text + @"' is invalid...",
                    Resources.ApplicationName,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                return false;
            }

            return true;
        }

        /// <summary>
        /// With the DropDownList style, Text equals the selected item, so comparing strings here
        /// matches the item names.
        /// </summary>
        private void cboControlType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Hide the stuff
            txtCustomControlType.Visible = false;
            // Hidden first, then shown again only for the custom type, so any other selection
            // leaves the name row hidden.
            lbCustomControlName.Visible = false;

            // If custom control
            if (cboControlType.Text == "WebControlCustom")
            {
                // Show the stuff
                txtCustomControlType.Visible = true;
                lbCustomControlName.Visible = true;
            }

            // Reset layout
            if (txtCustomControlType.Visible == false)
            {
                // Custom type is hidden, move the fields up
                lblControlLocator.Location = new Point(lblControlLocator.Location.X, 52);
                // Without the name row, the locator row takes its y of 52 and attributes moves to
                // 77. The client height drops to 168, which is 25 pixels less than the 193 used
                // when the row is shown.
                txtControlLocator.Location = new Point(txtControlLocator.Location.X, 52);
                lblControlAttributes.Location = new Point(lblControlAttributes.Location.X, 77);
                txtControlAttributes.Location = new Point(txtControlAttributes.Location.X, 77);

                // Resize the dialog
                ClientSize = new Size(ClientSize.Width, 168);
            }
            else
            {
                // Custom type is shown, move the fields down
                lblControlLocator.Location = new Point(lblControlLocator.Location.X, 77);
                // With the name row shown, the rows sit at 77 and 103, matching the 193 client
                // height set in InitializeComponent.
                txtControlLocator.Location = new Point(txtControlLocator.Location.X, 77);
                lblControlAttributes.Location = new Point(lblControlAttributes.Location.X, 103);
                txtControlAttributes.Location = new Point(txtControlAttributes.Location.X, 103);
                
                // Resize the dialog
                ClientSize = new Size(ClientSize.Width, 193);
            }

            // Disable properties
            switch (cboControlType.Text)
            {
                case "WebControlIgnore":
                    {
                        // Only disables input. Any text already in the box stays and is still
                        // checked by IsControlAttributesValid.
                        txtControlAttributes.Enabled = false;
                    } break;
                default:
                    {
                        txtControlAttributes.Enabled = true;
                    } break;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes components only on an explicit dispose, not from the finalizer path.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        { 
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConfigurationControlDlg));
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lbCustomControlName = new System.Windows.Forms.Label();
            this.txtCustomControlType = new System.Windows.Forms.TextBox();
            this.lblControlAttributes = new System.Windows.Forms.Label();
            this.txtControlAttributes = new System.Windows.Forms.TextBox();
            this.lblControlLocator = new System.Windows.Forms.Label();
            this.txtControlLocator = new System.Windows.Forms.TextBox();
            this.cboControlType = new System.Windows.Forms.ComboBox();
            this.lblControlType = new System.Windows.Forms.Label();
            this.panel1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnOK);
            this.panel1.Controls.Add(this.btnCancel);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(8, 146);
            this.panel1.Name = "panel1";
            this.panel1.Padding = new System.Windows.Forms.Padding(8);
            this.panel1.Size = new System.Drawing.Size(478, 39);
            this.panel1.TabIndex = 0;
            // 
            // btnOK
            // 
            this.btnOK.Dock = System.Windows.Forms.DockStyle.Right;
            this.btnOK.Location = new System.Drawing.Point(320, 8);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 9;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Dock = System.Windows.Forms.DockStyle.Right;
            this.btnCancel.Location = new System.Drawing.Point(395, 8);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 10;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.lbCustomControlName);
            this.groupBox1.Controls.Add(this.txtCustomControlType);
            this.groupBox1.Controls.Add(this.lblControlAttributes);
            this.groupBox1.Controls.Add(this.txtControlAttributes);
            this.groupBox1.Controls.Add(this.lblControlLocator);
            this.groupBox1.Controls.Add(this.txtControlLocator);
            this.groupBox1.Controls.Add(this.cboControlType);
            this.groupBox1.Controls.Add(this.lblControlType);
            this.groupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox1.Location = new System.Drawing.Point(8, 8);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Padding = new System.Windows.Forms.Padding(8);
            this.groupBox1.Size = new System.Drawing.Size(478, 138);
            this.groupBox1.TabIndex = 28;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Properties";
            // 
            // lbCustomControlName
            // 
            this.lbCustomControlName.AutoSize = true;
            this.lbCustomControlName.Location = new System.Drawing.Point(23, 55);
            this.lbCustomControlName.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lbCustomControlName.Name = "lbCustomControlName";
            this.lbCustomControlName.Size = new System.Drawing.Size(35, 13);
            this.lbCustomControlName.TabIndex = 3;
            this.lbCustomControlName.Text = "Name";
            // 
            // txtCustomControlType
            // 
            this.txtCustomControlType.Location = new System.Drawing.Point(106, 52);
            this.txtCustomControlType.Margin = new System.Windows.Forms.Padding(2);
            this.txtCustomControlType.Name = "txtCustomControlType";
            this.txtCustomControlType.Size = new System.Drawing.Size(340, 20);
            this.txtCustomControlType.TabIndex = 4;
            this.txtCustomControlType.Visible = false;
            // 
            // lblControlAttributes
            // 
            this.lblControlAttributes.AutoSize = true;
            this.lblControlAttributes.Location = new System.Drawing.Point(23, 105);
            this.lblControlAttributes.Name = "lblControlAttributes";
            this.lblControlAttributes.Size = new System.Drawing.Size(51, 13);
            this.lblControlAttributes.TabIndex = 7;
            this.lblControlAttributes.Text = "Attributes";
            // 
            // txtControlAttributes
            // 
            this.txtControlAttributes.Location = new System.Drawing.Point(106, 103);
            this.txtControlAttributes.Name = "txtControlAttributes";
            this.txtControlAttributes.Size = new System.Drawing.Size(340, 20);
            this.txtControlAttributes.TabIndex = 8;
            // 
            // lblControlLocator
            // 
            this.lblControlLocator.AutoSize = true;
            this.lblControlLocator.Location = new System.Drawing.Point(23, 80);
            this.lblControlLocator.Name = "lblControlLocator";
            this.lblControlLocator.Size = new System.Drawing.Size(43, 13);
            this.lblControlLocator.TabIndex = 5;
            this.lblControlLocator.Text = "Locator";
            // 
            // txtControlLocator
            // 
            this.txtControlLocator.Location = new System.Drawing.Point(106, 77);
            this.txtControlLocator.Name = "txtControlLocator";
            this.txtControlLocator.Size = new System.Drawing.Size(340, 20);
            this.txtControlLocator.TabIndex = 6;
            // 
            // cboControlType
            // 
            this.cboControlType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboControlType.FormattingEnabled = true;
            this.cboControlType.Items.AddRange(new object[] {
            "WebButton",
            "WebLink",
            "WebTextBox",
            "WebRadioButton",
            "WebCheckBox",
            "WebComboBox",
            "WebListBox",
            "WebRangeSlider",
            "WebLabel",
            "WebTable",
            "WebControlIgnore",
            "WebControlCustom"});
            this.cboControlType.Location = new System.Drawing.Point(106, 24);
            this.cboControlType.Name = "cboControlType";
            this.cboControlType.Size = new System.Drawing.Size(150, 21);
            this.cboControlType.TabIndex = 2;
            this.cboControlType.SelectedIndexChanged += new System.EventHandler(this.cboControlType_SelectedIndexChanged);
            // 
            // lblControlType
            // 
            this.lblControlType.AutoSize = true;
            this.lblControlType.Location = new System.Drawing.Point(23, 27);
            this.lblControlType.Name = "lblControlType";
            this.lblControlType.Size = new System.Drawing.Size(31, 13);
            this.lblControlType.TabIndex = 1;
            this.lblControlType.Text = "Type";
            // 
            // ConfigurationControlDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(494, 193);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ConfigurationControlDlg";
            this.Padding = new System.Windows.Forms.Padding(8);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Edit Control";
            this.Load += new System.EventHandler(this.ConfigureControlDlg_Load);
            this.panel1.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Created and wired in InitializeComponent; the handlers above read, show, hide and
        /// reposition them.
        /// </summary>
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label lblControlAttributes;
        private System.Windows.Forms.TextBox txtControlAttributes;
        private System.Windows.Forms.Label lblControlLocator;
        private System.Windows.Forms.TextBox txtControlLocator;
        /// <summary>
        /// The item order is fixed in InitializeComponent: index 0 is "WebButton" (the Load
        /// default), and "WebControlCustom" is last.
        /// </summary>
        private System.Windows.Forms.ComboBox cboControlType;
        private System.Windows.Forms.Label lblControlType;
        private System.Windows.Forms.TextBox txtCustomControlType;
        private System.Windows.Forms.Label lbCustomControlName;
    }
}
