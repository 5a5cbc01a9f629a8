/*
 * Modal dialog that turns an action signature into a call text built from up to three typed-in
 * argument values. The caller passes an ordered map of argument names to type names and a map of
 * variable names to type names, sets Method and IsValidation, then shows the dialog. On load, the
 * names label the rows, unused rows are hidden, and in validation mode the Actual row suggests
 * variables while a Description row gets a preset message. OK checks the required field and then
 * has PrepareMethod replace Method with the built call, which the caller reads after
 * DialogResult.OK.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace FenleLia
{
    /// <summary>
    /// Dialog for entering the arguments of a script action
    /// </summary>
    public class ScriptBuilderArgumentsDlg : Form
    {
        /// <summary>
        /// Holds the signature text before the dialog is shown and the finished call text after OK
        /// or Enter, so callers should read it only after an OK result.
        /// </summary>
        private String method = null;
        /// <summary>
        /// Switches on the Actual and Description handling in loading, checking and quoting; when
        /// false, every argument is treated only by its type.
        /// </summary>
        private bool isValidation = false;
        /// <summary>
        /// Argument name to type name; enumeration order decides which row shows which argument and
        /// where each value lands in the call, and it must be non-null before the form loads
        /// because OnFormLoad reads Count.
        /// </summary>
        private Dictionary<String, String> methodArguments = null;
        /// <summary>
        /// Variable name to type name; keys are what the Actual field must match, and values are
        /// filtered by the exact strings "bool" and "string" for suggestions.
        /// </summary>
        private Dictionary<String, String> mapGlobalVaribles = null;

        public string Method
        {
            get { return method; }
            set { method = value; }
        }

        public bool IsValidation
        {
            get { return isValidation; }
            set { isValidation = value; }
        }

        /// <summary>
        /// The setter is internal and in this class is only called from the constructor.
        /// </summary>
        public Dictionary<String, String> MapOfMethodArguments
        {
            get { return methodArguments; }
            internal set { methodArguments = value; }
        }

        public Dictionary<String, String> MapOfVaribles
        {
            get { return mapGlobalVaribles; }
            internal set { mapGlobalVaribles = value; }
        }

        /// <summary>
        /// Both maps and Method must be in place before the form is shown, as OnFormLoad reads all
        /// three; the maps are kept as given, not copied.
        /// </summary>
        public ScriptBuilderArgumentsDlg(Dictionary<String, String> methodArguments, Dictionary<String, String> getters)
        {
            MapOfMethodArguments = methodArguments;
            MapOfVaribles = getters;
            InitializeComponent();
        }

        #region Windows Form Designer code
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;
        private GroupBox groupBoxArguments;
        private Label label1;
        /// <summary>
        /// Read-only, so the user cannot edit the signature; PrepareMethod re-reads its text as the
        /// source of the method name.
        /// </summary>
        private TextBox txtMethod;
        private Panel panel1;
        private Button bntCancel;
        private Button bntOK;
        private Label lblArgumentLabel3;
        private Label lblArgumentLabel2;
        private Label lblArgumentLabel1;
        private TextBox txtArgument3;
        private TextBox txtArgument2;
        private TextBox txtArgument1;
        #endregion

        /// <summary>
        /// Cleans up all resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false</param>
        protected override void Dispose(bool disposing)
        {
            // Disposing the container only when called from Dispose() releases designer components
            // once and leaves finalizer calls to the base class.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Argument rows sit 26 pixels apart (text boxes at 50, 76 and 102), which is the height
        /// OnFormLoad removes per hidden row; the OK button has no DialogResult and closes only
        /// through its handler, while Cancel has both a DialogResult and a handler.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ScriptBuilderArgumentsDlg));
            this.groupBoxArguments = new System.Windows.Forms.GroupBox();
            this.lblArgumentLabel3 = new System.Windows.Forms.Label();
            this.lblArgumentLabel2 = new System.Windows.Forms.Label();
            this.lblArgumentLabel1 = new System.Windows.Forms.Label();
            this.txtArgument3 = new System.Windows.Forms.TextBox();
            this.txtArgument2 = new System.Windows.Forms.TextBox();
            this.txtArgument1 = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtMethod = new System.Windows.Forms.TextBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.bntOK = new System.Windows.Forms.Button();
            this.bntCancel = new System.Windows.Forms.Button();
            this.groupBoxArguments.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBoxArguments
            // 
            this.groupBoxArguments.Controls.Add(this.lblArgumentLabel3);
            this.groupBoxArguments.Controls.Add(this.lblArgumentLabel2);
            this.groupBoxArguments.Controls.Add(this.lblArgumentLabel1);
            this.groupBoxArguments.Controls.Add(this.txtArgument3);
            this.groupBoxArguments.Controls.Add(this.txtArgument2);
            this.groupBoxArguments.Controls.Add(this.txtArgument1);
            this.groupBoxArguments.Controls.Add(this.label1);
            this.groupBoxArguments.Controls.Add(this.txtMethod);
            this.groupBoxArguments.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBoxArguments.Location = new System.Drawing.Point(8, 8);
            this.groupBoxArguments.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.groupBoxArguments.Name = "groupBoxArguments";
            this.groupBoxArguments.Padding = new System.Windows.Forms.Padding(8);
            this.groupBoxArguments.Size = new System.Drawing.Size(478, 138);
            this.groupBoxArguments.TabIndex = 1;
            this.groupBoxArguments.TabStop = false;
            this.groupBoxArguments.Text = "Arguments";
            // 
            // lblArgumentLabel3
            // 
            this.lblArgumentLabel3.AutoSize = true;
            this.lblArgumentLabel3.Location = new System.Drawing.Point(26, 105);
            this.lblArgumentLabel3.Name = "lblArgumentLabel3";
            this.lblArgumentLabel3.Size = new System.Drawing.Size(58, 13);
            this.lblArgumentLabel3.TabIndex = 8;
            this.lblArgumentLabel3.Text = "Argument3";
            // 
            // lblArgumentLabel2
            // 
            this.lblArgumentLabel2.AutoSize = true;
            this.lblArgumentLabel2.Location = new System.Drawing.Point(26, 79);
            this.lblArgumentLabel2.Name = "lblArgumentLabel2";
            this.lblArgumentLabel2.Size = new System.Drawing.Size(58, 13);
            this.lblArgumentLabel2.TabIndex = 6;
            this.lblArgumentLabel2.Text = "Argument2";
            // 
            // lblArgumentLabel1
            // 
            this.lblArgumentLabel1.AutoSize = true;
            this.lblArgumentLabel1.Location = new System.Drawing.Point(26, 53);
            this.lblArgumentLabel1.Name = "lblArgumentLabel1";
            this.lblArgumentLabel1.Size = new System.Drawing.Size(58, 13);
            this.lblArgumentLabel1.TabIndex = 4;
            this.lblArgumentLabel1.Text = "Argument1";
            // 
            // txtArgument3
            // 
            this.txtArgument3.Location = new System.Drawing.Point(124, 102);
            this.txtArgument3.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtArgument3.Name = "txtArgument3";
            this.txtArgument3.Size = new System.Drawing.Size(330, 20);
            this.txtArgument3.TabIndex = 9;
            // 
            // txtArgument2
            // 
            this.txtArgument2.Location = new System.Drawing.Point(124, 76);
            this.txtArgument2.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtArgument2.Name = "txtArgument2";
            this.txtArgument2.Size = new System.Drawing.Size(330, 20);
            this.txtArgument2.TabIndex = 7;
            // 
            // txtArgument1
            // 
            this.txtArgument1.Location = new System.Drawing.Point(124, 50);
            this.txtArgument1.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtArgument1.Name = "txtArgument1";
            this.txtArgument1.Size = new System.Drawing.Size(330, 20);
            this.txtArgument1.TabIndex = 5;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(26, 27);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(37, 13);
            this.label1.TabIndex = 2;
            this.label1.Text = "Action";
            // 
            // txtMethod
            // 
            this.txtMethod.Location = new System.Drawing.Point(124, 24);
            this.txtMethod.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.txtMethod.Name = "txtMethod";
            this.txtMethod.ReadOnly = true;
            this.txtMethod.Size = new System.Drawing.Size(330, 20);
            this.txtMethod.TabIndex = 3;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.bntOK);
            this.panel1.Controls.Add(this.bntCancel);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(8, 146);
            this.panel1.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.panel1.Name = "panel1";
            this.panel1.Padding = new System.Windows.Forms.Padding(8);
            this.panel1.Size = new System.Drawing.Size(478, 39);
            this.panel1.TabIndex = 2;
            // 
            // bntOK
            // 
            this.bntOK.Dock = System.Windows.Forms.DockStyle.Right;
            this.bntOK.Location = new System.Drawing.Point(320, 8);
            this.bntOK.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.bntOK.Name = "bntOK";
            this.bntOK.Size = new System.Drawing.Size(75, 23);
            this.bntOK.TabIndex = 10;
            this.bntOK.Text = "OK";
            this.bntOK.UseVisualStyleBackColor = true;
            this.bntOK.Click += new System.EventHandler(this.OnOkButton_Click);
            // 
            // bntCancel
            // 
            this.bntCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.bntCancel.Dock = System.Windows.Forms.DockStyle.Right;
            this.bntCancel.Location = new System.Drawing.Point(395, 8);
            this.bntCancel.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.bntCancel.Name = "bntCancel";
            this.bntCancel.Size = new System.Drawing.Size(75, 23);
            this.bntCancel.TabIndex = 11;
            this.bntCancel.Text = "Cancel";
            this.bntCancel.UseVisualStyleBackColor = true;
            this.bntCancel.Click += new System.EventHandler(this.OnCancelButton_Click);
            // 
            // ScriptBuilderArgumentsDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(494, 193);
            this.Controls.Add(this.groupBoxArguments);
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(2);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ScriptBuilderArgumentsDlg";
            this.Padding = new System.Windows.Forms.Padding(8);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Add Action";
            this.Load += new System.EventHandler(this.OnFormLoad);
            this.groupBoxArguments.ResumeLayout(false);
            this.groupBoxArguments.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Runs once when the form first loads, so Method and both maps must be set before
        /// ShowDialog; later changes do not relabel the rows.
        /// </summary>
        private void OnFormLoad(object sender, EventArgs e)
        {
            // Shows the signature as given; it stays there unchanged and is what PrepareMethod
            // later parses.
            this.txtMethod.Text = Method;
            // Labels take the dictionary keys in enumeration order, and the same order later
            // decides which text box feeds which argument. Label text left unchanged keeps its
            // designer default.
            if (this.MapOfMethodArguments.Count > 0)
                this.lblArgumentLabel1.Text = this.MapOfMethodArguments.ElementAt(0).Key;

            if (this.MapOfMethodArguments.Count > 1)
                this.lblArgumentLabel2.Text = this.MapOfMethodArguments.ElementAt(1).Key;

            if (this.MapOfMethodArguments.Count > 2)
                this.lblArgumentLabel3.Text = this.MapOfMethodArguments.ElementAt(2).Key;

            // Each hidden row takes away one 26-pixel row height. Example: with one argument, the
            // client height shrinks from 193 to 141.
            if (this.MapOfMethodArguments.Count < 2)
            {
                this.lblArgumentLabel2.Visible = false;
                this.txtArgument2.Visible = false;
                this.ClientSize = new System.Drawing.Size(this.ClientSize.Width, ClientSize.Height - 26);
            }
            if (this.MapOfMethodArguments.Count < 3)
            {
                this.lblArgumentLabel3.Visible = false;
                this.txtArgument3.Visible = false;
                this.ClientSize = new System.Drawing.Size(this.ClientSize.Width, ClientSize.Height - 26);
            }

            // These matches compare against argument names taken from the keys, so they rely on
            // the exact names "Actual" and "Description".
            if (this.IsValidation)
            {
                // The match is on the label text, so it works only when the key set on load is
                // exactly "Actual"; an unmatched row keeps its designer label and never matches.
                if (this.lblArgumentLabel1.Text == "Actual")
                {
                    this.txtArgument1.AutoCompleteMode = AutoCompleteMode.Suggest;
                    this.txtArgument1.AutoCompleteSource = AutoCompleteSource.CustomSource;
                    AutoCompleteStringCollection collection1 = new AutoCompleteStringCollection();
                    // Variable types are compared as the exact strings "bool" and "string". The
                    // first row suggests only bool variables and the second row only string
                    // variables.
                    foreach (KeyValuePair<String, String> pair in this.MapOfVaribles)
                    {
                        if (pair.Value == "bool")
                            collection1.Add(pair.Key);
                    }
                    this.txtArgument1.AutoCompleteCustomSource = collection1;
                }
                // With three arguments the Actual name sits in the second row, as
                // IsAllRequiredFieldAreEntered expects for that count.
                if (this.lblArgumentLabel2.Text == "Actual")
                {
                    this.txtArgument2.AutoCompleteMode = AutoCompleteMode.Suggest;
                    this.txtArgument2.AutoCompleteSource = AutoCompleteSource.CustomSource;
                    AutoCompleteStringCollection collection2 = new AutoCompleteStringCollection();
                    foreach (KeyValuePair<String, String> pair in this.MapOfVaribles)
                    {
                        if (pair.Value == "string")
                            collection2.Add(pair.Key);
                    }
                    this.txtArgument2.AutoCompleteCustomSource = collection2;
                }

                // The description comes from the signature text as loaded. Example: a Method
                // containing "AssertTrue" fills this row with "Varible was expected to be
                // true...", which the user can still edit.
                if (this.lblArgumentLabel2.Text == "Description")
                {
                    this.txtArgument2.Text = GetDescription(Method);
                }
                if (this.lblArgumentLabel3.Text == "Description")
                {
                    this.txtArgument3.Text = GetDescription(Method);
                }
            }
            // Puts keyboard focus in the first argument box so typing starts there.
            this.txtArgument1.Select();
        }

        /// <summary>
        /// Matching is by plain substring on the signature; a null Method would throw on the first
        /// Contains call.
        /// </summary>
        private String GetDescription(String Method)
        {
            // Checks run in this order and the first substring found wins. A name containing no
            // known assertion gives an empty description.
            if (Method.Contains("AssertEqualTo"))
                return "Varible was expected to be equal data...";

            if (Method.Contains("AssertNotEqualTo"))
                return "Varible was expected to be not equal data...";

            if (Method.Contains("AssertTrue"))
                return "Varible was expected to be true...";

            if (Method.Contains("AssertFalse"))
                return "Varible was expected to be false...";

            return "";
        }

        private void OnOkButton_Click(object sender, EventArgs e)
        {
            // On failure the check has already shown its message box, so this handler only has to
            // keep the dialog open.
            if (!IsAllRequiredFieldAreEntered())
            {
                // Setting the result to None keeps the modal dialog open; the OK button carries
                // no DialogResult of its own, as Mono closes a dialog as soon as one is set.
                DialogResult = DialogResult.None;
                return;
            }
            // Method is rebuilt before the result is set, so a caller reading Method after OK sees
            // the finished call, not the signature.
            PrepareMethod();
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Returns true at once when not validating, and in validation mode for any argument count
        /// other than 2 or 3.
        /// </summary>
        private Boolean IsAllRequiredFieldAreEntered()
        {
            if (this.IsValidation)
            {
                // The Actual row must name a known variable. For two arguments it is the first
                // row, and for three it is the second. Any other argument count is not checked at
                // all.
                if (this.MapOfMethodArguments.Count == 2)
                {
                    // An empty text fails before the lookup, and a non-empty text must be an
                    // existing key in the variable map, not just any word.
                    if (String.IsNullOrEmpty(this.txtArgument1.Text) || !this.MapOfVaribles.ContainsKey(this.txtArgument1.Text))
                    {
                        MessageBox.Show("The property 'Actual' must be a valid variable...", FenleLia.Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        return false;
                    }
                }
                else if (this.MapOfMethodArguments.Count == 3)
                {
                    if (String.IsNullOrEmpty(this.txtArgument2.Text) || !this.MapOfVaribles.ContainsKey(this.txtArgument2.Text))
                    {
                        MessageBox.Show("The property 'Actual' must be a valid variable...", FenleLia.Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        return false;
                    }
                }
            }
            return true;
        }

        private void OnCancelButton_Click(object sender, EventArgs e)
        {
            // The Cancel button also carries DialogResult.Cancel from the designer; setting it
            // here and calling Close gives the same outcome either way.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Unlike the OK button, this handler builds the call without running the required-field
        /// check.
        /// </summary>
        void OnKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Return)
            {
                PrepareMethod();
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        /// <summary>
        /// Reads only the text boxes and the argument map, and writes only Method; it can run again
        /// because it takes the signature from txtMethod, not from the already rebuilt Method.
        /// </summary>
        private void PrepareMethod()
        {
            // Method may already hold a built call from an earlier run, so the signature is taken
            // from the read-only box to keep the name parse on the original text.
            this.Method = this.txtMethod.Text;
            List<String> arguments = new List<string>();
            // Method must contain '(' at this point; IndexOf returns -1 otherwise and Substring
            // throws. Example: "AssertTrue(bool Actual)" gives the name "AssertTrue".
            String methodName = this.Method.Substring(0, this.Method.IndexOf('('));
            // Only three text boxes exist; a fourth or later entry gets an empty argument, which
            // is quoted as "" when its type is string.
            for (int i = 0; i < this.MapOfMethodArguments.Count; i++)
            {
                // The type name is the map value at the same index as the row; only the exact
                // string "string" triggers quoting below.
                String type = this.MapOfMethodArguments.ElementAt(i).Value;
                String argument = "";
                if (i == 0)
                    argument = this.txtArgument1.Text;
                else if (i == 1)
                    argument = this.txtArgument2.Text;
                else if (i == 2)
                    argument = this.txtArgument3.Text;

                // A string value is wrapped in double quotes unless it starts with "@", which
                // marks it as an expression to be written as-is. Example: "abc" becomes "\"abc\"",
                // and "@x" becomes x.
                if (type == "string" && !argument.StartsWith("@"))
                {
                    if (this.IsValidation)
                    {
                        // In a validation the Actual argument names a variable, so it stays
                        // unquoted even when its type is string. Its position matches the one
                        // IsAllRequiredFieldAreEntered checks: the first of two arguments, or the
                        // second of three.
                        if (this.MapOfMethodArguments.Count == 2 && i == 0)
                        {
                            // The variable name is added as typed, so an "@" at its start would be
                            // kept here rather than removed.
                            arguments.Add(argument);
                        }
                        else if (this.MapOfMethodArguments.Count == 3 && i == 1)
                        {
                            arguments.Add(argument);
                        }
                        else
                        {
                            arguments.Add("\"" + argument + "\"");
                        }
                    }
                    else
                    {
                        arguments.Add("\"" + argument + "\"");
                    }
                }
                else
                {
                    // Every "@" is removed, not only the leading one, so "@a@b" becomes "ab".
                    argument = argument.Replace("@", "");
                    // Non-string values such as numbers, bools or variable names are inserted as
                    // typed, with no check that they fit their type.
                    arguments.Add(argument);
                }
            }
            // Arguments are joined with ", " in dictionary order. Example: name "AssertEqualTo"
            // with arguments x, "5", "msg" gives AssertEqualTo(x, "5", "msg").
            this.Method = methodName + "(" + String.Join(", ", arguments.ToArray()) + ")";
        }
    }
}
