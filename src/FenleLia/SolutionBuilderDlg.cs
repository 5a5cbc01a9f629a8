/*
 * A dialog that collects a name, web address, user id, password and solution directory for a new
 * solution. The caller sets the properties before showing it, and reads them back once it closes
 * with OK. Load copies the properties into the boxes and attaches sample text to the name and
 * address boxes. The OK handler removes that sample text and copies the boxes back into the
 * properties. It then offers to create a missing directory, derives SolutionPath, validates, and
 * either closes with OK or restores the sample text and stays open.
 */
namespace FenleLia
{
	using System;
	using System.Collections.Generic;
	using System.Drawing;
	using System.IO;
	using System.Windows.Forms;

	using Renroria.SolutionBuilder.Generator;

	public class SolutionBuilderDlg : Form
	{
		/// <summary>
		/// These fields back the public properties of the same names. OK overwrites name, address,
		/// user id and password every time, but the directory and path only when the chosen
		/// directory exists.
		/// </summary>
		string _template;
		string _applicationName;
		string _applicationUrl;
		string _userId;
		string _password;
		string _solutionDirectory;
		string _solutionPath;
		string _configurationFile;
		SolutionBuilderConfiguration _configuration;

		/// <summary>
		/// Holds the placeholders of the name and address boxes so the OK handler can clear and
		/// restore them as a group.
		/// </summary>
		List<TextBoxPlaceholder> _textBoxPlaceholders;

		public SolutionBuilderDlg()
		{
			// Created before InitializeComponent so the list already exists when the Load handler
			// adds to it.
			_textBoxPlaceholders = new List<TextBoxPlaceholder>();
			InitializeComponent();
		}

		public string Template
		{
			get
			{
				return _template;
			}

			set
			{
				_template = value;
			}
		}

		public string ApplicationName
		{
			get
			{
				return _applicationName;
			}

			set
			{
				_applicationName = value;
			}
		}

		public string ApplicationUrl
		{
			get
			{
				return _applicationUrl;
			}

			set
			{
				_applicationUrl = value;
			}
		}

		public string UserId
		{
			get
			{
				return _userId;
			}

			set
			{
				_userId = value;
			}
		}

		public string Password
		{
			get
			{
				return _password;
			}

			set
			{
				_password = value;
			}
		}

		public string SolutionDirectory
		{
			get
			{
				return _solutionDirectory;
			}

			set
			{
				_solutionDirectory = value;
			}
		}

		public string SolutionPath
		{
			get
			{
				return _solutionPath;
			}

			set
			{
				_solutionPath = value;
			}
		}

		public string ConfigurationFile
		{
			get
			{
				return _configurationFile;
			}

			set
			{
				_configurationFile = value;
			}
		}

		/// <summary>
		/// Copies the property values into the boxes each time the form loads.
		/// </summary>
		void SolutionBuilderDlg_Load(object sender, EventArgs e)
		{
			_applicationNameTextBox.Text = this.ApplicationName;
			_applicationUrlTextBox.Text = this.ApplicationUrl;
			_userIdTextBox.Text = this.UserId;
			_passwordTextBox.Text = this.Password;
			_solutionDirectoryTextBox.Text = this.SolutionDirectory;
			// Placeholders are attached after the saved values are copied in, so they see the
			// boxes' real starting text.
			InitializeTextBoxPlaceshoders();
		}

		/// <summary>
		/// Only the name and address boxes get sample text; user id, password and directory start
		/// with the caller's values or empty.
		/// </summary>
		void InitializeTextBoxPlaceshoders()
		{
			_textBoxPlaceholders.Add(new TextBoxPlaceholder(_applicationNameTextBox, "Google "));
			_textBoxPlaceholders.Add(new TextBoxPlaceholder(_applicationUrlTextBox, "https://www.google.dk "));
		}

		/// <summary>
		/// Runs as the OK button's Click handler, not on FormClosing, so Cancel skips all
		/// validation and directory creation.
		/// </summary>
		void SolutionBuilderDlg_FormClosing(object sender, EventArgs e)
		{
			// Clear all placeholders
			foreach (TextBoxPlaceholder tbp in _textBoxPlaceholders)
			{
				// Clearing first keeps the sample text from being copied into the properties below
				// as if the user had typed it.
				tbp.Clear();
			}

			this.ApplicationName = _applicationNameTextBox.Text;
			this.ApplicationUrl = _applicationUrlTextBox.Text;
			// User id and password are taken as typed; ValidateProperties does not check either of
			// them.
			this.UserId = _userIdTextBox.Text;
			this.Password = _passwordTextBox.Text;

			// The directory box is read-only, so its text comes only from the browse button or the
			// caller's SolutionDirectory.
			if (!string.IsNullOrEmpty(_solutionDirectoryTextBox.Text) && !Directory.Exists(_solutionDirectoryTextBox.Text))
			{
				if (MessageBox.Show("The solutions directory does not exist...\nDo you want to create the solutions directory?", FenleLia.Properties.Resources.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) == DialogResult.Yes)
				{
					// Once created, the existence check below passes, so SolutionPath is derived
					// from the new directory.
					Directory.CreateDirectory(_solutionDirectoryTextBox.Text);
				}
				else
				{
					// None keeps the dialog open for correction; the OK button sets DialogResult.OK
					// only at the end, as Mono closes a dialog as soon as a button's DialogResult
					// is set.
					this.DialogResult = DialogResult.None;

					// Restore all placeholders
					foreach (TextBoxPlaceholder tbp in _textBoxPlaceholders)
					{
						// Puts the placeholders back, since they were cleared above and the dialog
						// stays open.
						tbp.Initialize();
					}

					return;
				}
			}

			if (!string.IsNullOrEmpty(_solutionDirectoryTextBox.Text) && Directory.Exists(_solutionDirectoryTextBox.Text))
			{
				this.SolutionDirectory = _solutionDirectoryTextBox.Text;
				// Example: directory C:\Work and name Google give C:\Work\the-google-framework.
				// Only set when the directory exists, so an empty or declined directory leaves
				// SolutionPath as it was.
				this.SolutionPath = string.Format("{0}\\the-{1}-framework", _solutionDirectoryTextBox.Text, this.ApplicationName.ToLower());
			}

			// Validation runs after the path is derived because it checks SolutionPath, not the
			// directory box.
			if (!ValidateProperties())
			{
				this.DialogResult = DialogResult.None;

				// Restore all placeholders
				foreach (TextBoxPlaceholder tbp in _textBoxPlaceholders)
				{
					tbp.Initialize();
				}

				return;
			}

			// Setting OK on the modal form closes it, and the caller can then read the updated
			// properties.
			this.DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Returns false at the first failing check after showing its message, so the user sees one
		/// error at a time.
		/// </summary>
		public bool ValidateProperties()
		{
			if (string.IsNullOrEmpty(this.ApplicationName))
			{
				MessageBox.Show("The solution property Name must be specified...", FenleLia.Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}

			if (!FrameworkManagerUtilities.IsValidCSharpClass(this.ApplicationName))
			{
				MessageBox.Show("The solution Name must be a valid C# name...", FenleLia.Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}

			if (string.IsNullOrEmpty(this.ApplicationUrl))
			{
				MessageBox.Show("The solution property URL must be specified...", FenleLia.Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}

			// The empty check above already returned, so only non-empty addresses reach this test.
			if (!string.IsNullOrEmpty(this.ApplicationUrl) && !FrameworkManagerUtilities.IsValidURI(this.ApplicationUrl))
			{
				MessageBox.Show("The solution property URL must be valid locator...", FenleLia.Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}

			// SolutionPath is set only after a directory exists, so a blank directory fails here
			// unless the caller had already set SolutionPath.
			if (string.IsNullOrEmpty(this.SolutionPath))
			{
				MessageBox.Show("The solution property Directory must be specified...", FenleLia.Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}

			return true;
		}

		void _browseButton_Click(object sender, EventArgs e)
		{
			using (OpenFileDialog fileDialog = new OpenFileDialog())
			{
				// An open-file dialog is used as a folder picker: names are not validated and the
				// file need not exist, so only the folder part of FileName is kept.
				fileDialog.ValidateNames = false;
				fileDialog.CheckFileExists = false;
				// The dialog still insists that the folder part of the entered path exists.
				fileDialog.CheckPathExists = true;
				// This fixed file name lets the user press Open in any folder without choosing a
				// file.
				fileDialog.FileName = "Folder Selection";

				if (fileDialog.ShowDialog() == DialogResult.OK)
				{
					// Example: C:\Work\Folder Selection gives C:\Work, dropping the fixed file
					// name.
					_solutionDirectoryTextBox.Text = Path.GetDirectoryName(fileDialog.FileName);
				}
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

		#region Windows Form Designer generated code
		/// <summary>
		/// The OK button has no DialogResult of its own and runs the closing handler on Click,
		/// while Cancel carries DialogResult.Cancel and closes the dialog without any checks.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolutionBuilderDlg));
			this._propertiesGroupBox = new System.Windows.Forms.GroupBox();
			this._passwordTextBox = new System.Windows.Forms.TextBox();
			this._userIdTextBox = new System.Windows.Forms.TextBox();
			this._applicationUrlTextBox = new System.Windows.Forms.TextBox();
			this._passwordLabel = new System.Windows.Forms.Label();
			this._userIdLabel = new System.Windows.Forms.Label();
			this._urlAddressLabel = new System.Windows.Forms.Label();
			this._browseButton = new System.Windows.Forms.Button();
			this._applicationDirLabel = new System.Windows.Forms.Label();
			this._solutionDirectoryTextBox = new System.Windows.Forms.TextBox();
			this._applicationNameLabel = new System.Windows.Forms.Label();
			this._applicationNameTextBox = new System.Windows.Forms.TextBox();
			this._bottomPanel = new System.Windows.Forms.Panel();
			this._okButton = new System.Windows.Forms.Button();
			this._cancelButton = new System.Windows.Forms.Button();
			this._propertiesGroupBox.SuspendLayout();
			this._bottomPanel.SuspendLayout();
			this.SuspendLayout();
			this._propertiesGroupBox.Controls.Add(this._passwordTextBox);
			this._propertiesGroupBox.Controls.Add(this._userIdTextBox);
			this._propertiesGroupBox.Controls.Add(this._applicationUrlTextBox);
			this._propertiesGroupBox.Controls.Add(this._passwordLabel);
			this._propertiesGroupBox.Controls.Add(this._userIdLabel);
			this._propertiesGroupBox.Controls.Add(this._urlAddressLabel);
			this._propertiesGroupBox.Controls.Add(this._browseButton);
			this._propertiesGroupBox.Controls.Add(this._applicationDirLabel);
			this._propertiesGroupBox.Controls.Add(this._solutionDirectoryTextBox);
			this._propertiesGroupBox.Controls.Add(this._applicationNameLabel);
			this._propertiesGroupBox.Controls.Add(this._applicationNameTextBox);
			this._propertiesGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this._propertiesGroupBox.Location = new System.Drawing.Point(8, 8);
			this._propertiesGroupBox.Margin = new System.Windows.Forms.Padding(2);
			this._propertiesGroupBox.Name = "groupBox2";
			this._propertiesGroupBox.Size = new System.Drawing.Size(468, 167);
			this._propertiesGroupBox.TabIndex = 1;
			this._propertiesGroupBox.TabStop = false;
			this._propertiesGroupBox.Text = "Properties";
			this._passwordTextBox.Location = new System.Drawing.Point(147, 102);
			this._passwordTextBox.Margin = new System.Windows.Forms.Padding(2);
			this._passwordTextBox.Name = "txtPassword";
			this._passwordTextBox.PasswordChar = '*';
			this._passwordTextBox.Size = new System.Drawing.Size(250, 20);
			this._passwordTextBox.TabIndex = 3;
			this._passwordTextBox.UseSystemPasswordChar = true;
			this._userIdTextBox.Location = new System.Drawing.Point(147, 78);
			this._userIdTextBox.Margin = new System.Windows.Forms.Padding(2);
			this._userIdTextBox.Name = "txtUserId";
			this._userIdTextBox.Size = new System.Drawing.Size(250, 20);
			this._userIdTextBox.TabIndex = 2;
			this._applicationUrlTextBox.Location = new System.Drawing.Point(147, 54);
			this._applicationUrlTextBox.Margin = new System.Windows.Forms.Padding(2);
			this._applicationUrlTextBox.Name = "txtUrl";
			this._applicationUrlTextBox.Size = new System.Drawing.Size(250, 20);
			this._applicationUrlTextBox.TabIndex = 1;
			this._passwordLabel.AutoSize = true;
			this._passwordLabel.Location = new System.Drawing.Point(33, 105);
			this._passwordLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this._passwordLabel.Name = "lblPassword";
			this._passwordLabel.Size = new System.Drawing.Size(53, 13);
			this._passwordLabel.TabIndex = 99;
			this._passwordLabel.Text = "Password";
			this._userIdLabel.AutoSize = true;
			this._userIdLabel.Location = new System.Drawing.Point(33, 81);
			this._userIdLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this._userIdLabel.Name = "lblUserId";
			this._userIdLabel.Size = new System.Drawing.Size(43, 13);
			this._userIdLabel.TabIndex = 99;
			this._userIdLabel.Text = "User ID";
			this._urlAddressLabel.AutoSize = true;
			this._urlAddressLabel.Location = new System.Drawing.Point(33, 57);
			this._urlAddressLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this._urlAddressLabel.Name = "lblUrl";
			this._urlAddressLabel.Size = new System.Drawing.Size(29, 13);
			this._urlAddressLabel.TabIndex = 99;
			this._urlAddressLabel.Text = "URL";
			this._browseButton.Location = new System.Drawing.Point(401, 125);
			this._browseButton.Margin = new System.Windows.Forms.Padding(2);
			this._browseButton.Name = "btnBrowse";
			this._browseButton.Size = new System.Drawing.Size(35, 22);
			this._browseButton.TabIndex = 5;
			this._browseButton.Text = "...";
			this._browseButton.UseVisualStyleBackColor = true;
			this._browseButton.Click += new System.EventHandler(this._browseButton_Click);
			this._applicationDirLabel.AutoSize = true;
			this._applicationDirLabel.Location = new System.Drawing.Point(33, 129);
			this._applicationDirLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this._applicationDirLabel.Name = "lblSolutionDir";
			this._applicationDirLabel.Size = new System.Drawing.Size(49, 13);
			this._applicationDirLabel.TabIndex = 99;
			this._applicationDirLabel.Text = "Directory";
			this._solutionDirectoryTextBox.Location = new System.Drawing.Point(147, 126);
			this._solutionDirectoryTextBox.Margin = new System.Windows.Forms.Padding(2);
			this._solutionDirectoryTextBox.Name = "txtDirectory";
			this._solutionDirectoryTextBox.ReadOnly = true;
			this._solutionDirectoryTextBox.Size = new System.Drawing.Size(250, 20);
			this._solutionDirectoryTextBox.TabIndex = 4;
			this._applicationNameLabel.AutoSize = true;
			this._applicationNameLabel.Location = new System.Drawing.Point(33, 33);
			this._applicationNameLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this._applicationNameLabel.Name = "lblName";
			this._applicationNameLabel.Size = new System.Drawing.Size(35, 13);
			this._applicationNameLabel.TabIndex = 99;
			this._applicationNameLabel.Text = "Name";
			this._applicationNameTextBox.Location = new System.Drawing.Point(147, 30);
			this._applicationNameTextBox.Margin = new System.Windows.Forms.Padding(2);
			this._applicationNameTextBox.Name = "txtName";
			this._applicationNameTextBox.Size = new System.Drawing.Size(250, 20);
			this._applicationNameTextBox.TabIndex = 0;
			this._bottomPanel.Controls.Add(this._okButton);
			this._bottomPanel.Controls.Add(this._cancelButton);
			this._bottomPanel.Dock = DockStyle.Bottom;
			this._bottomPanel.Location = new System.Drawing.Point(8, 175);
			this._bottomPanel.Name = "panel2";
			this._bottomPanel.Padding = new System.Windows.Forms.Padding(8);
			this._bottomPanel.Size = new System.Drawing.Size(468, 38);
			this._bottomPanel.TabIndex = 6;
			this._okButton.Dock = System.Windows.Forms.DockStyle.Right;
			this._okButton.Location = new System.Drawing.Point(304, 8);
			this._okButton.Name = "btnOK";
			this._okButton.Size = new System.Drawing.Size(81, 22);
			this._okButton.TabIndex = 6;
			this._okButton.Text = "OK";
			this._okButton.UseVisualStyleBackColor = true;
			this._okButton.Click += new System.EventHandler(this.SolutionBuilderDlg_FormClosing);
			this._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this._cancelButton.Dock = System.Windows.Forms.DockStyle.Right;
			this._cancelButton.Location = new System.Drawing.Point(385, 8);
			this._cancelButton.Name = "button4";
			this._cancelButton.Size = new System.Drawing.Size(75, 22);
			this._cancelButton.TabIndex = 7;
			this._cancelButton.Text = "Cancel";
			this._cancelButton.UseVisualStyleBackColor = true;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(484, 221);
			this.Controls.Add(this._propertiesGroupBox);
			this.Controls.Add(this._bottomPanel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Margin = new System.Windows.Forms.Padding(2);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SolutionBuilderDlg";
			this.Padding = new System.Windows.Forms.Padding(8);
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Create New Solution";
			this.Load += new System.EventHandler(this.SolutionBuilderDlg_Load);
			this._propertiesGroupBox.ResumeLayout(false);
			this._propertiesGroupBox.PerformLayout();
			this._bottomPanel.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		/// <summary>
		/// InitializeComponent never assigns components, so Dispose only passes on to the base
		/// form.
		/// </summary>
		System.ComponentModel.IContainer components = null;
		GroupBox _propertiesGroupBox;
		TextBox _applicationNameTextBox;
		Label _applicationDirLabel;
		Button _browseButton;
		Label _applicationNameLabel;
		Label _passwordLabel;
		Label _userIdLabel;
		Label _urlAddressLabel;
		TextBox _passwordTextBox;
		TextBox _userIdTextBox;
		TextBox _applicationUrlTextBox;
		TextBox _solutionDirectoryTextBox;
		Panel _bottomPanel;
		Button _okButton;
		Button _cancelButton;
		#endregion
	}
}
