/*
 * Lets the user build a test script as an ordered list of page actions, and collects the script's
 * identifier, name, description and category. The caller sets the string properties before showing
 * the dialog. Load copies them into the text boxes, opens a preview window and lists the
 * actionwords that the static project gives for LandingPage. Choosing an actionword (Enter in the
 * filter when one match is left, or Enter or double-click in the list) runs AddActionWord.
 * AddActionWord may prompt for arguments, turns a primitive result into a variable assignment,
 * moves the current page when the result is a page, and appends a step. Back and Clear remove
 * steps and work out the current page again; a valid OK converts the names and fills
 * ListOfActionwords.
 */
namespace FenleLia {
    using System;
    using System.IO;
    using System.Drawing;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Collections.Generic;
    using Renroria.Web.Enroller;
    using Renroria.ScriptBuilder.Generator;
    /// <summary>
    /// Dialog that collects a script's id, name, description and category plus an ordered list of
    /// steps; on OK the steps are copied into ListOfActionwords in list order.
    /// </summary>
    public class ScriptBuilderDlg : Form {
        /// <summary>
        /// The field is static, so every instance shares it, and each constructor call replaces the
        /// project seen by any other open instance.
        /// </summary>
        private static ScriptBuilderProject scriptBuilderProject;
        private string identifier;
        private string category;
        private string scriptName;
        private string description;
        private string landingPage;
        private string screenshotPath;
        private string projectPath;
        private List<ScriptBuilderConfigurationActionword> listOfActionwords;
        /// <summary>
        /// RestoreState fills this at the end of Load. btnOK_Click clears each entry before reading
        /// the boxes and initializes them again when validation fails.
        /// </summary>
        private List<TextBoxPlaceholder> textBoxPlaceholders;
        /// <summary>
        /// Load creates this, so it stays null until the form first loads; ShowScreenshot and
        /// FormClosing check for null.
        /// </summary>
        private ScriptBuilderPreviewDlg previewDlg;
        private IContainer components;
        private Panel panel1;
        private Panel panel2;
        private GroupBox groupBoxProperties;
        private GroupBox groupBoxSteps;
        private Label labelIdentifier;
        private Label labelName;
        private Label labelDescription;
        private Label labelCategory;
        private TextBox txtIdentifier;
        private TextBox txtName;
        private TextBox txtDescription;
        private TextBox txtCategory;
        private ListView listViewSteps;
        private Panel panelToolsSteps;
        private Button bntBack;
        private Button bntClear;
        private Label labelPageClass;
        private TextBox txtPageClass;
        private Button btnOK;
        private Button btnCancel;
        private GroupBox groupBoxActionWords;
        private ListView listViewActionWords;
        private Panel panel3;
        private TextBox txtMethodFilter;
        private Label labelFilter;
        private ImageList imageListActionwords;
        /// <summary>
        /// Identifier, Category, ScriptName and Description are input and output. Load shows their
        /// values, and btnOK_Click overwrites them with the converted text even when validation
        /// then fails.
        /// </summary>
        public string Identifier {
            get { return identifier; }
            set { identifier = value; }
        }
        public string Category {
            get { return category; }
            set { category = value; }
        }
        public string ScriptName {
            get { return scriptName; }
            set { scriptName = value; }
        }
        public string Description {
            get { return description; }
            set { description = value; }
        }
        /// <summary>
        /// The start page is shown in the Origin box on Load, and it is the page Clear returns to
        /// and Back starts from.
        /// </summary>
        public string LandingPage {
            get { return landingPage; }
            set { landingPage = value; }
        }
        /// <summary>
        /// This folder holds one PNG per page name and is read by ShowScreenshot.
        /// </summary>
        public string ScreenshotPath {
            get { return screenshotPath; }
            set { screenshotPath = value; }
        }
        /// <summary>
        /// ValidateScriptDetails passes this to Path.Combine as the root for
        /// Category\ScriptName.cs, and Path.Combine throws if it is null when OK is pressed.
        /// </summary>
        public string ProjectPath {
            get { return projectPath; }
            set { projectPath = value; }
        }
        /// <summary>
        /// Only the constructor uses the private setter, so callers get the same list instance that
        /// btnOK_Click appends to.
        /// </summary>
        public List<ScriptBuilderConfigurationActionword> ListOfActionwords {
            get { return listOfActionwords; }
            private set { listOfActionwords = value; }
        }
        /// <summary>
        /// The project lists the actionwords of the loaded page objects.
        /// </summary>
        public ScriptBuilderDlg(ScriptBuilderProject project) {
            scriptBuilderProject = project;
            textBoxPlaceholders = new List<TextBoxPlaceholder>();
            ListOfActionwords = new List<ScriptBuilderConfigurationActionword>();
            InitializeComponent();
        }
        /// <summary>
        /// This runs on OK, Cancel or the close box alike, so the modeless preview is closed
        /// together with this dialog.
        /// </summary>
        private void ScriptBuilderDlg_FormClosing(object sender, FormClosingEventArgs e) {
            if (previewDlg != null) {
                previewDlg.Close();
            }
        }
        /// <summary>
        /// The columns are added in code, and their positions are the subitem indices read
        /// everywhere else; Page and ReturnValue have zero width, so they hold data without being
        /// shown.
        /// </summary>
        private void ScriptBuilderDlg_Load(object sender, EventArgs e) {
            txtIdentifier.Text = Identifier;
            txtCategory.Text = Category;
            txtName.Text = ScriptName;
            txtDescription.Text = Description;
            const int icoWidth = 25;
            const int idWidth = 25;
            const int stepWidth = 500;
            const int originWidth = 0;
            const int returnWidth = 0;
            // Both lists get the same five columns in the same order. That is why AddActionWord
            // can read an actionword item's subitems 2 to 4, and AddStep writes steps with the
            // same layout.
            listViewSteps.Columns.Add("", icoWidth, HorizontalAlignment.Center);
            listViewSteps.Columns.Add("#", idWidth, HorizontalAlignment.Center);
            listViewSteps.Columns.Add(ColumnsId.Method.ToString(), stepWidth, HorizontalAlignment.Left);
            listViewSteps.Columns.Add(ColumnsId.Page.ToString(), originWidth, HorizontalAlignment.Left);
            listViewSteps.Columns.Add(ColumnsId.ReturnValue.ToString(), returnWidth, HorizontalAlignment.Left);
            listViewActionWords.Columns.Add("", icoWidth, HorizontalAlignment.Center);
            listViewActionWords.Columns.Add("#", idWidth, HorizontalAlignment.Center);
            listViewActionWords.Columns.Add(ColumnsId.Method.ToString(), stepWidth, HorizontalAlignment.Left);
            listViewActionWords.Columns.Add(ColumnsId.Page.ToString(), originWidth, HorizontalAlignment.Left);
            listViewActionWords.Columns.Add(ColumnsId.ReturnValue.ToString(), returnWidth, HorizontalAlignment.Left);
            // The preview window is opened modeless beside this form and closed in FormClosing.
            previewDlg = new ScriptBuilderPreviewDlg();
            previewDlg.ParentSize = this.Size;
            previewDlg.ParentLocation = this.Location;
            previewDlg.Show();
            txtPageClass.Text = LandingPage;
            UpdateActionWords(LandingPage, null);
            // This call comes after previewDlg.Show, so the Visible check inside ShowScreenshot
            // can pass.
            ShowScreenshot(txtPageClass.Text);
            txtMethodFilter.Select();
            // Placeholders are registered last, after the text boxes have been filled from the
            // properties.
            RestoreState();
        }
        private void RestoreState() {
            // Each entry pairs a text box with its sample text, and every call adds four more
            // entries to the list.
            textBoxPlaceholders.Add(new TextBoxPlaceholder(txtIdentifier, "TID0001 "));
            textBoxPlaceholders.Add(new TextBoxPlaceholder(txtCategory, "BusinessTests "));
            textBoxPlaceholders.Add(new TextBoxPlaceholder(txtName, "Add New Product Tests "));
            textBoxPlaceholders.Add(new TextBoxPlaceholder(txtDescription, "As a user I want to add a new product... "));
        }
        private bool ValidateScriptDetails() {
            // Spaces are removed before the checks, so a name made only of spaces counts as empty.
            if (String.IsNullOrWhiteSpace(txtName.Text.Trim().Replace(" ", ""))) {
                MessageBox.Show("The Name property must be specified...", Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            if (String.IsNullOrWhiteSpace(txtCategory.Text.Trim().Replace(" ", ""))) {
                MessageBox.Show("The Category property must be specified...", Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            // This checks the raw name text with spaces removed, not ScriptName, so the appended "
            // Tests" suffix and PascalCasing take no part in this check.
            if (!FrameworkManagerUtilities.IsValidCSharpClass(txtName.Text.Trim().Replace(" ", ""))) {
                MessageBox.Show("The property 'Name' must be valid class name...", Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            // Uses the converted Category and ScriptName that btnOK_Click set just before this
            // check, not the raw text box values.
            if (File.Exists(Path.Combine(ProjectPath, Category, ScriptName + ".cs"))) {
                // Nothing is written here. The answer only decides whether OK goes ahead, and No
                // sends btnOK_Click down its failure path.
                if (MessageBox.Show("The script file already exist...\nDo you want to overwrite it?", Properties.Resources.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes) {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Empties the steps and goes back to the landing page with no filter.
        /// </summary>
        private void bntClear_Click(object sender, EventArgs e) {
            listViewSteps.Items.Clear();
            listViewActionWords.Items.Clear();
            // When the filter held text, emptying it raises TextChanged, which rebuilds the list
            // for the old page. The explicit UpdateActionWords call below then replaces it with
            // the landing page list.
            txtMethodFilter.Text = "";
            txtPageClass.Text = LandingPage;
            UpdateActionWords(LandingPage, null);
            ShowScreenshot(txtPageClass.Text);
        }
        /// <summary>
        /// Undo: removes the last step, then returns to the page implied by the new last step, or
        /// to the landing page when no steps remain.
        /// </summary>
        private void bntBack_Click(object sender, EventArgs e) {
            // The page is reset first, so it stays at LandingPage when no step remains, or when
            // the last remaining step has a primitive return value and an empty Page column.
            txtPageClass.Text = LandingPage;
            ShowScreenshot(txtPageClass.Text);
            if (listViewSteps.Items.Count > 0) {
                // Only the last row is removed here and Clear removes all rows, so the # numbers
                // of the remaining steps stay consecutive from 1.
                ListViewItem listItem = listViewSteps.Items[listViewSteps.Items.Count - 1];
                listViewSteps.Items.Remove(listItem);
            }
            if (listViewSteps.Items.Count > 0) {
                ListViewItem listItem = listViewSteps.Items[listViewSteps.Items.Count - 1];
                // Example: a last step "title3 = GetTitle()" with return value "string" and Page
                // "HomePage" sets the current page to HomePage.
                string methodStep = listItem.SubItems[3].Text;
                string methodReturnValue = listItem.SubItems[4].Text;
                // A non-primitive return value is the page that step led to; otherwise the step
                // stayed on its own page, held in the Page column.
                if (!IsPrimitiveType(methodReturnValue)) {
                    txtPageClass.Text = methodReturnValue;
                    ShowScreenshot(txtPageClass.Text);
                }
                else if (!String.IsNullOrEmpty(methodStep)) {
                    txtPageClass.Text = methodStep;
                    ShowScreenshot(txtPageClass.Text);
                }
            }
            // Emptying the filter may already rebuild the list through TextChanged; the call below
            // rebuilds it again for the page chosen above.
            txtMethodFilter.Text = "";
            UpdateActionWords(txtPageClass.Text, null);
        }
        private void btnCancel_Click(object sender, EventArgs e) {
            // btnCancel also carries DialogResult.Cancel from InitializeComponent, so a modal
            // caller sees Cancel and nothing is appended to ListOfActionwords.
            this.Close();
        }
        /// <summary>
        /// The placeholder text is cleared first so it is not read as user input; it is restored if
        /// validation fails.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e) {
            foreach (TextBoxPlaceholder textBoxPlaceholder in textBoxPlaceholders) {
                textBoxPlaceholder.Clear();
            }
            // Identifier is converted only; ValidateScriptDetails does not check it.
            this.Identifier = EnrollerUtilities.PascalCasing(txtIdentifier.Text, true);
            // " Tests" is appended and a doubled suffix collapsed, so "Business" and "Business
            // Tests" both become "BusinessTests".
            this.Category = EnrollerUtilities.PascalCasing(txtCategory.Text + " Tests", true).Replace("TestsTests", "Tests");
            this.ScriptName = EnrollerUtilities.PascalCasing(txtName.Text + " Tests", true).Replace("TestsTests", "Tests");
            // Description is only trimmed, not PascalCased.
            this.Description = txtDescription.Text.Trim();
            if (!ValidateScriptDetails()) {
                // Keeps the dialog open; btnOK sets DialogResult.OK only once the details are
                // valid, as Mono closes a dialog as soon as a button's DialogResult is set.
                this.DialogResult = DialogResult.None;
                foreach (TextBoxPlaceholder textBoxPlaceholder in textBoxPlaceholders) {
                    textBoxPlaceholder.Initialize();
                }
                return;
            }
            // Subitem order here must match AddStep: 2 name, 3 page, 4 return value; the step's
            // type is kept in ImageIndex.
            foreach (ListViewItem listItem in listViewSteps.Items) {
                ScriptBuilderConfigurationActionword actionwordConfiguration = new ScriptBuilderConfigurationActionword();
                actionwordConfiguration.Type = listItem.ImageIndex;
                actionwordConfiguration.Name = listItem.SubItems[2].Text;
                actionwordConfiguration.Page = listItem.SubItems[3].Text;
                actionwordConfiguration.ReturnValue = listItem.SubItems[4].Text;
                // Entries are added after whatever the list already holds.
                this.ListOfActionwords.Add(actionwordConfiguration);
            }
            this.DialogResult = DialogResult.OK;
        }
        /// <summary>
        /// Shows ScreenshotPath\pageName.png only when that file exists and the preview window is
        /// visible; otherwise the current picture stays.
        /// </summary>
        private void ShowScreenshot(string pageName) {
            if (previewDlg != null) {
                // The path is joined with a backslash, so ScreenshotPath "shots" and page
                // "HomePage" give "shots\HomePage.png". A null ScreenshotPath concatenates as
                // empty, giving "\HomePage.png".
                if ((File.Exists(ScreenshotPath + "\\" + pageName + ".png")) && (previewDlg.Visible)) {
                    previewDlg.ShowPicture(ScreenshotPath + "\\" + pageName + ".png");
                }
            }
        }
        /// <summary>
        /// Fills the list from the project for the given page; a null filter is passed on first
        /// load and after Clear.
        /// </summary>
        private void UpdateActionWords(string pageName, string filter) {
            // The project's list is fetched before the view is cleared, so if the fetch throws,
            // the old items stay shown.
            List<ScriptBuilderConfigurationActionword> actionwords = scriptBuilderProject.UpdateListsOfActionWords(pageName, filter);
            listViewActionWords.Items.Clear();
            foreach (ScriptBuilderConfigurationActionword actionword in actionwords) {
                // The item text stays empty; the type is the index of the icon in
                // imageListActionwords.
                ListViewItem listItem = new ListViewItem("", actionword.Type);
                // Numbering starts at 1 and follows the order in which items are added.
                listItem.SubItems.Add((listViewActionWords.Items.Count + 1).ToString());
                listItem.SubItems.Add(actionword.Name);
                listItem.SubItems.Add(actionword.Page);
                listItem.SubItems.Add(actionword.ReturnValue);
                listViewActionWords.Items.Add(listItem);
            }
            // Focus returns to the filter so the user can keep typing.
            txtMethodFilter.Select();
        }
        private void txtMethodFilter_TextChanged(object sender, EventArgs e) {
            // The filter always applies to txtPageClass, the current page. This handler also fires
            // when code sets the filter text, not only when the user types.
            UpdateActionWords(txtPageClass.Text, txtMethodFilter.Text);
        }
        /// <summary>
        /// Enter adds the action only when the filter leaves exactly one match. Down moves focus
        /// into the list and selects the first item. Both keys are suppressed.
        /// </summary>
        private void txtMethodFilter_KeyDown(object sender, KeyEventArgs e) {
            // Keys.Return and Keys.Enter are one value, so either test matches the Enter key.
            if ((e.KeyCode == Keys.Return) || (e.KeyCode == Keys.Enter)) {
                if (listViewActionWords.Items.Count == 1) {
                    AddActionWord(listViewActionWords.Items[0]);
                }
                e.SuppressKeyPress = true;
                return;
            }
            if (e.KeyCode == Keys.Down) {
                if (listViewActionWords.Items.Count > 0) {
                    // Focus moves to the list, so the next Enter there reaches
                    // listViewActionWords_KeyDown with the first item selected.
                    listViewActionWords.Select();
                    listViewActionWords.Items[0].Selected = true;
                }
                e.SuppressKeyPress = true;
                return;
            }
        }
        private void listViewActionWords_DoubleClick(object sender, EventArgs e) {
            // MultiSelect is off, so at most one item is selected; the check skips a double-click
            // that leaves none selected.
            if (listViewActionWords.SelectedItems.Count == 1) {
                AddActionWord(listViewActionWords.SelectedItems[0]);
            }
        }
        private void listViewActionWords_KeyDown(object sender, KeyEventArgs e) {
            // Unlike in the filter box, the key is not suppressed here.
            if ((e.KeyCode == Keys.Return) || (e.KeyCode == Keys.Enter)) {
                if (listViewActionWords.SelectedItems.Count == 1) {
                    AddActionWord(listViewActionWords.SelectedItems[0]);
                }
            }
        }
        private void AddActionWord(ListViewItem actionwordItem) {
            // The icon index is read as the type, and subitems 2 to 4 as method text, page and
            // return type, in the column layout built in Load.
            int type = actionwordItem.ImageIndex;
            string method = actionwordItem.SubItems[2].Text;
            string extendedMethod = actionwordItem.SubItems[3].Text;
            string methodReturnValue = actionwordItem.SubItems[4].Text;
            // The method text is expected to contain '('; IndexOf returns -1 otherwise and
            // Substring throws. Only the part before '(' is passed as the method name.
            Dictionary<string, string> methodArguments = scriptBuilderProject.GetListOfMethodArguments(type, extendedMethod, method.Substring(0, method.IndexOf('(')));
            // With no arguments, the prompt and the getter check are skipped, and the method text
            // is used as listed.
            if (methodArguments.Count > 0) {
                Dictionary<string, string> getters = new Dictionary<string, string>();
                foreach (ListViewItem listItem in listViewSteps.Items) {
                    // Example: a step "title3 = GetTitle()" that returns "string" adds
                    // getters["title3"] = "string".
                    string returnChecker = listItem.SubItems[2].Text;
                    string returnValue = listItem.SubItems[4].Text;
                    // Steps whose name holds '=' are variable assignments made for primitive
                    // return values; the text before '=' is the variable name offered to later
                    // steps. A repeated variable name would make Dictionary.Add throw.
                    if (returnChecker.Contains("=")) {
                        getters.Add(returnChecker.Substring(0, returnChecker.IndexOf("=")).Trim(), returnValue);
                    }
                }
                // Getter steps compare against earlier variables, so with no assignment step there
                // is nothing to pass and the step is refused.
                if ((type == (int)ActionwordTypeIds.Validation) && (getters.Count == 0)) {
                    MessageBox.Show("No getter varibles steps are defined in the steps...", Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                // The getters come from the step list as it is now, so only assignments made by
                // earlier steps are offered.
                ScriptBuilderArgumentsDlg pageActionArgumentsDlg = new ScriptBuilderArgumentsDlg(methodArguments, getters);
                pageActionArgumentsDlg.Method = method;
                if (type == (int)ActionwordTypeIds.Validation) { pageActionArgumentsDlg.IsValidation = true; }
                if (pageActionArgumentsDlg.ShowDialog() == DialogResult.OK) {
                    // The text the dialog returns replaces the method. It is what the step stores
                    // and what the variable name below is built from.
                    method = pageActionArgumentsDlg.Method;
                }
                else {
                    // Cancelling the argument prompt adds no step and leaves the current page
                    // unchanged.
                    return;
                }
            }
            if (IsPrimitiveType(methodReturnValue)) {
                // Builds a variable name from the method name with "Get" and "Contains" removed
                // and the next step number appended, e.g. "GetTitle()" as step 3 gives "Title3",
                // then "title3".
                string variableName = method.Substring(0, method.IndexOf('(')).Replace("Get", "").Replace("Contains", "") + (listViewSteps.Items.Count + 1).ToString();
                // Replace is case-sensitive and removes every occurrence, so "ContainsGetItem(x)"
                // as step 2 gives "Item2" and then "item2". The name is never empty because the
                // step number is appended: a bare "Get()" as step 4 gives "4", whose first
                // character is not upper case.
                if ((!String.IsNullOrEmpty(variableName)) && (Char.IsUpper(variableName[0]))) {
                    variableName = char.ToLower(variableName[0]) + variableName.Substring(1);
                }
                // The stored step text becomes, for example, "title3 = GetTitle()", which the '='
                // test picks up as an assignment in later calls.
                method = variableName + " = " + method;
            }
            // A non-primitive return value names the page the action leads to, so the current page
            // moves there before the step is added.
            if (!IsPrimitiveType(methodReturnValue)) {
                txtPageClass.Text = methodReturnValue;
                ShowScreenshot(txtPageClass.Text);
            }
            // The step keeps the page the actionword was listed under (extendedMethod), and Back
            // uses it when the return value is primitive.
            AddStep(type, method, extendedMethod, methodReturnValue);
            // If the filter held text, emptying it fires TextChanged for the new page; the call
            // below rebuilds the list again either way.
            txtMethodFilter.Text = "";
            // The list is rebuilt for the new page with the filter cleared.
            UpdateActionWords(txtPageClass.Text, txtMethodFilter.Text);
        }
        /// <summary>
        /// The type becomes the image index, so the icon shows the action kind and OK reads it back
        /// as Type.
        /// </summary>
        private void AddStep(int type, string method, string page, string returnValue) {
            // The 0 given to the constructor is replaced by type on the next line.
            ListViewItem listItem = new ListViewItem("", 0);
            listItem.ImageIndex = type;
            // The # value equals the step number that AddActionWord appends to variable names,
            // because both use Count + 1 before the add.
            listItem.SubItems.Add((listViewSteps.Items.Count + 1).ToString());
            listItem.SubItems.Add(method);
            listItem.SubItems.Add(page);
            listItem.SubItems.Add(returnValue);
            listViewSteps.Items.Add(listItem);
        }
        /// <summary>
        /// Only these four names count as values; any other return value is treated as a page name.
        /// </summary>
        private bool IsPrimitiveType(string returnValue) {
            // The comparison is ordinal and case-sensitive, so "String" or "Int32" are taken as
            // page names. A null or empty value also returns false.
            if ((returnValue == "string") || (returnValue == "int") || (returnValue == "double") || (returnValue == "bool")) {
                return true;
            }
            return false;
        }
        /// <summary>
        /// Owner draw with default rendering is used only to alternate row colours.
        /// </summary>
        private void listViewSteps_DrawItem(object sender, DrawListViewItemEventArgs e) {
            e.DrawDefault = true;
            UserControlListView.SetRowBackColor(e);
            return;
        }
        private void listViewSteps_DrawColumnHeader(object sender, DrawListViewColumnHeaderEventArgs e) {
            // OwnerDraw is on for the list, so headers must either be drawn here or set to
            // DrawDefault, or they are left blank.
            e.DrawDefault = true;
        }
        private void listViewActionWords_DrawItem(object sender, DrawListViewItemEventArgs e) {
            // This repeats the listViewSteps handling, so both lists render alike.
            e.DrawDefault = true;
            UserControlListView.SetRowBackColor(e);
            return;
        }
        private void listViewActionWords_DrawColumnHeader(object sender, DrawListViewColumnHeaderEventArgs e) {
            e.DrawDefault = true;
        }
        protected override void Dispose(bool disposing) {
            // components owns imageListActionwords, so disposing it here releases the image list
            // with the form.
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Both owner-drawn lists share imageListActionwords. An image's position there is the icon
        /// index that equals an actionword type, so the order must match the type numbers the
        /// project uses. btnOK has no DialogResult, so only btnOK_Click sets it. txtPageClass is
        /// disabled, so only code changes the current page.
        /// </summary>
        private void InitializeComponent() {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ScriptBuilderDlg));
            this.panel1 = new Panel();
            this.groupBoxSteps = new GroupBox();
            this.listViewSteps = new ListView();
            this.imageListActionwords = new ImageList(this.components);
            this.panelToolsSteps = new Panel();
            this.labelPageClass = new Label();
            this.txtPageClass = new TextBox();
            this.bntBack = new Button();
            this.bntClear = new Button();
            this.groupBoxActionWords = new GroupBox();
            this.listViewActionWords = new ListView();
            this.panel3 = new Panel();
            this.labelFilter = new Label();
            this.txtMethodFilter = new TextBox();
            this.groupBoxProperties = new GroupBox();
            this.txtCategory = new TextBox();
            this.txtDescription = new TextBox();
            this.txtName = new TextBox();
            this.txtIdentifier = new TextBox();
            this.labelCategory = new Label();
            this.labelDescription = new Label();
            this.labelName = new Label();
            this.labelIdentifier = new Label();
            this.panel2 = new Panel();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.panel1.SuspendLayout();
            this.groupBoxSteps.SuspendLayout();
            this.panelToolsSteps.SuspendLayout();
            this.groupBoxActionWords.SuspendLayout();
            this.panel3.SuspendLayout();
            this.groupBoxProperties.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // panel1
            this.panel1.Controls.Add(this.groupBoxSteps);
            this.panel1.Controls.Add(this.groupBoxActionWords);
            this.panel1.Controls.Add(this.groupBoxProperties);
            this.panel1.Dock = DockStyle.Fill;
            this.panel1.Location = new Point(8, 8);
            this.panel1.Margin = new Padding(2);
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(668, 706);
            this.panel1.TabIndex = 0;
            // groupBoxSteps
            this.groupBoxSteps.Controls.Add(this.listViewSteps);
            this.groupBoxSteps.Controls.Add(this.panelToolsSteps);
            this.groupBoxSteps.Dock = DockStyle.Fill;
            this.groupBoxSteps.Location = new Point(0, 136);
            this.groupBoxSteps.Margin = new Padding(8);
            this.groupBoxSteps.Name = "groupBoxSteps";
            this.groupBoxSteps.Padding = new Padding(8, 8, 8, 4);
            this.groupBoxSteps.Size = new Size(668, 320);
            this.groupBoxSteps.TabIndex = 2;
            this.groupBoxSteps.TabStop = false;
            this.groupBoxSteps.Text = "Steps";
            // listViewSteps
            this.listViewSteps.Dock = DockStyle.Fill;
            this.listViewSteps.HideSelection = false;
            this.listViewSteps.Location = new Point(8, 21);
            this.listViewSteps.Margin = new Padding(2);
            this.listViewSteps.Name = "listViewSteps";
            this.listViewSteps.OwnerDraw = true;
            this.listViewSteps.Size = new Size(652, 256);
            this.listViewSteps.SmallImageList = this.imageListActionwords;
            this.listViewSteps.TabIndex = 1;
            this.listViewSteps.UseCompatibleStateImageBehavior = false;
            this.listViewSteps.View = View.Details;
            this.listViewSteps.DrawColumnHeader += new DrawListViewColumnHeaderEventHandler(this.listViewSteps_DrawColumnHeader);
            this.listViewSteps.DrawItem += new DrawListViewItemEventHandler(this.listViewSteps_DrawItem);
            // imageListActionwords
            this.imageListActionwords.ImageStream = (ImageListStreamer)resources.GetObject("imageListActionwords.ImageStream");
            this.imageListActionwords.TransparentColor = Color.Transparent;
            this.imageListActionwords.Images.SetKeyName(0, "lock-1.png");
            this.imageListActionwords.Images.SetKeyName(1, "globe.png");
            this.imageListActionwords.Images.SetKeyName(2, "Home_16x.png");
            this.imageListActionwords.Images.SetKeyName(3, "Home_16x.png");
            this.imageListActionwords.Images.SetKeyName(4, "GridMultiColumn_16x.png");
            this.imageListActionwords.Images.SetKeyName(5, "PinnedItem_16x.png");
            this.imageListActionwords.Images.SetKeyName(6, "document.png");
            this.imageListActionwords.Images.SetKeyName(7, "clock.png");
            this.imageListActionwords.Images.SetKeyName(8, "camera.png");
            this.imageListActionwords.Images.SetKeyName(9, "dashboard.png");
            this.imageListActionwords.Images.SetKeyName(10, "folder.png");
            this.imageListActionwords.Images.SetKeyName(11, "like.png");
            this.imageListActionwords.Images.SetKeyName(12, "list.png");
            // panelToolsSteps
            this.panelToolsSteps.Controls.Add(this.labelPageClass);
            this.panelToolsSteps.Controls.Add(this.txtPageClass);
            this.panelToolsSteps.Controls.Add(this.bntBack);
            this.panelToolsSteps.Controls.Add(this.bntClear);
            this.panelToolsSteps.Dock = DockStyle.Bottom;
            this.panelToolsSteps.Location = new Point(8, 277);
            this.panelToolsSteps.Name = "panelToolsSteps";
            this.panelToolsSteps.Padding = new Padding(8);
            this.panelToolsSteps.Size = new Size(652, 39);
            this.panelToolsSteps.TabIndex = 0;
            // labelPageClass
            this.labelPageClass.AutoSize = true;
            this.labelPageClass.Location = new Point(10, 13);
            this.labelPageClass.Margin = new Padding(2, 0, 2, 0);
            this.labelPageClass.Name = "labelPageClass";
            this.labelPageClass.Size = new Size(34, 13);
            this.labelPageClass.TabIndex = 5;
            this.labelPageClass.Text = "Origin";
            // txtPageClass
            this.txtPageClass.Enabled = false;
            this.txtPageClass.Location = new Point(47, 9);
            this.txtPageClass.Margin = new Padding(2);
            this.txtPageClass.Name = "txtPageClass";
            this.txtPageClass.Size = new Size(246, 20);
            this.txtPageClass.TabIndex = 4;
            // bntBack
            this.bntBack.Dock = DockStyle.Right;
            this.bntBack.Location = new Point(494, 8);
            this.bntBack.Name = "bntBack";
            this.bntBack.Size = new Size(75, 23);
            this.bntBack.TabIndex = 3;
            this.bntBack.Text = "Back";
            this.bntBack.UseVisualStyleBackColor = true;
            this.bntBack.Click += new EventHandler(this.bntBack_Click);
            // bntClear
            this.bntClear.Dock = DockStyle.Right;
            this.bntClear.Font = new Font("Microsoft Sans Serif", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.bntClear.Location = new Point(569, 8);
            this.bntClear.Name = "bntClear";
            this.bntClear.Size = new Size(75, 23);
            this.bntClear.TabIndex = 2;
            this.bntClear.Text = "Clear";
            this.bntClear.UseVisualStyleBackColor = true;
            this.bntClear.Click += new EventHandler(this.bntClear_Click);
            // groupBoxActionWords
            this.groupBoxActionWords.Controls.Add(this.listViewActionWords);
            this.groupBoxActionWords.Controls.Add(this.panel3);
            this.groupBoxActionWords.Dock = DockStyle.Bottom;
            this.groupBoxActionWords.Location = new Point(0, 456);
            this.groupBoxActionWords.Margin = new Padding(8);
            this.groupBoxActionWords.Name = "groupBoxActionWords";
            this.groupBoxActionWords.Padding = new Padding(8);
            this.groupBoxActionWords.Size = new Size(668, 250);
            this.groupBoxActionWords.TabIndex = 1;
            this.groupBoxActionWords.TabStop = false;
            this.groupBoxActionWords.Text = "Actionwords";
            // listViewActionWords
            this.listViewActionWords.Dock = DockStyle.Fill;
            this.listViewActionWords.FullRowSelect = true;
            this.listViewActionWords.HideSelection = false;
            this.listViewActionWords.Location = new Point(8, 60);
            this.listViewActionWords.MultiSelect = false;
            this.listViewActionWords.Name = "listViewActionWords";
            this.listViewActionWords.OwnerDraw = true;
            this.listViewActionWords.Size = new Size(652, 182);
            this.listViewActionWords.SmallImageList = this.imageListActionwords;
            this.listViewActionWords.TabIndex = 2;
            this.listViewActionWords.UseCompatibleStateImageBehavior = false;
            this.listViewActionWords.View = View.Details;
            this.listViewActionWords.DrawColumnHeader += new DrawListViewColumnHeaderEventHandler(this.listViewActionWords_DrawColumnHeader);
            this.listViewActionWords.DrawItem += new DrawListViewItemEventHandler(this.listViewActionWords_DrawItem);
            this.listViewActionWords.DoubleClick += new EventHandler(this.listViewActionWords_DoubleClick);
            this.listViewActionWords.KeyDown += new KeyEventHandler(this.listViewActionWords_KeyDown);
            // panel3
            this.panel3.Controls.Add(this.labelFilter);
            this.panel3.Controls.Add(this.txtMethodFilter);
            this.panel3.Dock = DockStyle.Top;
            this.panel3.Location = new Point(8, 21);
            this.panel3.Name = "panel3";
            this.panel3.Padding = new Padding(8);
            this.panel3.Size = new Size(652, 39);
            this.panel3.TabIndex = 16;
            // labelFilter
            this.labelFilter.AutoSize = true;
            this.labelFilter.Location = new Point(10, 11);
            this.labelFilter.Margin = new Padding(2, 0, 2, 0);
            this.labelFilter.Name = "labelFilter";
            this.labelFilter.Size = new Size(29, 13);
            this.labelFilter.TabIndex = 6;
            this.labelFilter.Text = "Filter";
            // txtMethodFilter
            this.txtMethodFilter.Dock = DockStyle.Right;
            this.txtMethodFilter.Location = new Point(77, 8);
            this.txtMethodFilter.Name = "txtMethodFilter";
            this.txtMethodFilter.Size = new Size(567, 20);
            this.txtMethodFilter.TabIndex = 1;
            this.txtMethodFilter.TextChanged += new EventHandler(this.txtMethodFilter_TextChanged);
            this.txtMethodFilter.KeyDown += new KeyEventHandler(this.txtMethodFilter_KeyDown);
            // groupBoxProperties
            this.groupBoxProperties.Controls.Add(this.txtCategory);
            this.groupBoxProperties.Controls.Add(this.txtDescription);
            this.groupBoxProperties.Controls.Add(this.txtName);
            this.groupBoxProperties.Controls.Add(this.txtIdentifier);
            this.groupBoxProperties.Controls.Add(this.labelCategory);
            this.groupBoxProperties.Controls.Add(this.labelDescription);
            this.groupBoxProperties.Controls.Add(this.labelName);
            this.groupBoxProperties.Controls.Add(this.labelIdentifier);
            this.groupBoxProperties.Dock = DockStyle.Top;
            this.groupBoxProperties.Location = new Point(0, 0);
            this.groupBoxProperties.Margin = new Padding(8);
            this.groupBoxProperties.Name = "groupBoxProperties";
            this.groupBoxProperties.Padding = new Padding(8);
            this.groupBoxProperties.Size = new Size(668, 136);
            this.groupBoxProperties.TabIndex = 0;
            this.groupBoxProperties.TabStop = false;
            this.groupBoxProperties.Text = "Properties";
            // txtCategory
            this.txtCategory.Location = new Point(112, 102);
            this.txtCategory.Margin = new Padding(3, 6, 3, 3);
            this.txtCategory.Name = "txtCategory";
            this.txtCategory.Size = new Size(530, 20);
            this.txtCategory.TabIndex = 7;
            // txtDescription
            this.txtDescription.Location = new Point(112, 76);
            this.txtDescription.Margin = new Padding(2, 6, 2, 2);
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.Size = new Size(530, 20);
            this.txtDescription.TabIndex = 6;
            // txtName
            this.txtName.Location = new Point(111, 50);
            this.txtName.Margin = new Padding(3, 6, 3, 3);
            this.txtName.Name = "txtName";
            this.txtName.Size = new Size(530, 20);
            this.txtName.TabIndex = 5;
            // txtIdentifier
            this.txtIdentifier.Location = new Point(111, 24);
            this.txtIdentifier.Name = "txtIdentifier";
            this.txtIdentifier.Size = new Size(530, 20);
            this.txtIdentifier.TabIndex = 0;
            // labelCategory
            this.labelCategory.AutoSize = true;
            this.labelCategory.Location = new Point(28, 105);
            this.labelCategory.Margin = new Padding(2, 10, 2, 0);
            this.labelCategory.Name = "labelCategory";
            this.labelCategory.Size = new Size(49, 13);
            this.labelCategory.TabIndex = 4;
            this.labelCategory.Text = "Category";
            // labelDescription
            this.labelDescription.AutoSize = true;
            this.labelDescription.Location = new Point(28, 79);
            this.labelDescription.Margin = new Padding(2, 10, 2, 0);
            this.labelDescription.Name = "labelDescription";
            this.labelDescription.Size = new Size(60, 13);
            this.labelDescription.TabIndex = 3;
            this.labelDescription.Text = "Description";
            // labelName
            this.labelName.AutoSize = true;
            this.labelName.Location = new Point(28, 53);
            this.labelName.Margin = new Padding(2, 10, 2, 0);
            this.labelName.Name = "labelName";
            this.labelName.Size = new Size(35, 13);
            this.labelName.TabIndex = 2;
            this.labelName.Text = "Name";
            // labelIdentifier
            this.labelIdentifier.AutoSize = true;
            this.labelIdentifier.Location = new Point(28, 27);
            this.labelIdentifier.Margin = new Padding(3, 3, 3, 0);
            this.labelIdentifier.Name = "labelIdentifier";
            this.labelIdentifier.Size = new Size(16, 13);
            this.labelIdentifier.TabIndex = 0;
            this.labelIdentifier.Text = "Id";
            // panel2
            this.panel2.Controls.Add(this.btnOK);
            this.panel2.Controls.Add(this.btnCancel);
            this.panel2.Dock = DockStyle.Bottom;
            this.panel2.Location = new Point(8, 714);
            this.panel2.Margin = new Padding(2);
            this.panel2.Name = "panel2";
            this.panel2.Padding = new Padding(8);
            this.panel2.Size = new Size(668, 39);
            this.panel2.TabIndex = 1;
            // btnOK
            this.btnOK.Dock = DockStyle.Right;
            this.btnOK.Font = new Font("Microsoft Sans Serif", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.btnOK.Location = new Point(510, 8);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(75, 23);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            // btnCancel
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Dock = DockStyle.Right;
            this.btnCancel.Font = new Font("Microsoft Sans Serif", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.btnCancel.Location = new Point(585, 8);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // ScriptBuilderDlg
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(684, 761);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panel2);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.Margin = new Padding(2);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ScriptBuilderDlg";
            this.Padding = new Padding(8);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Script Builder";
            this.FormClosing += new FormClosingEventHandler(this.ScriptBuilderDlg_FormClosing);
            this.Load += new EventHandler(this.ScriptBuilderDlg_Load);
            this.panel1.ResumeLayout(false);
            this.groupBoxSteps.ResumeLayout(false);
            this.panelToolsSteps.ResumeLayout(false);
            this.panelToolsSteps.PerformLayout();
            this.groupBoxActionWords.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.panel3.PerformLayout();
            this.groupBoxProperties.ResumeLayout(false);
            this.groupBoxProperties.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
