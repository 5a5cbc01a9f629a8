using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using FenleLia.Utilities;

namespace FenleLia
{
    /// <summary>
    /// Framework Manager user control for source code viewer
    /// </summary>
    public class UserControlSourceCode : UserControl
    {
        #region interface

        /// <summary>
        /// load the given file into rich text box
        /// </summary>
        /// <param name="filePath"></param>
        internal void LoadFile(string filePath)
        {
            // Hidden while loading and coloring so the many selection changes the formatter makes
            // are not drawn one by one.
            richTextBoxSourceCode.Hide();

            try
            {
                // PlainText load. Coloring comes only from the formatter, and any load error goes
                // to the caller once the view is shown again.
                richTextBoxSourceCode.LoadFile(filePath, RichTextBoxStreamType.PlainText);
                RichTextBoxFormatter.FormatAsCSharpSourceCode(richTextBoxSourceCode);

                // Moves the caret back to the start, so the view opens at the top of the file
                // after formatting changed the selection.
                richTextBoxSourceCode.SelectionStart = 0;
                richTextBoxSourceCode.ScrollToCaret();
            }
            finally
            {
                richTextBoxSourceCode.Show();
            }
        }

        #endregion

        #region helpers

        /// <summary>
        /// creator
        /// </summary>
        public UserControlSourceCode()
        {
            InitializeComponent();
        }

        /// <summary>
        /// dispose
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region designer

        private IContainer components = null;
        private RichTextBox richTextBoxSourceCode;

        /// <summary>
        /// build the user interface layout
        /// </summary>
        private void InitializeComponent()
        {
            this.richTextBoxSourceCode = new RichTextBox();
            this.SuspendLayout();
            // 
            // richTextBoxSourceCode
            // 
            this.richTextBoxSourceCode.Dock = DockStyle.Fill;
            this.richTextBoxSourceCode.Location = new Point(0, 0);
            this.richTextBoxSourceCode.Name = "richTextBoxSourceCode";
            this.richTextBoxSourceCode.Size = new Size(483, 406);
            this.richTextBoxSourceCode.TabIndex = 1;
            this.richTextBoxSourceCode.Text = "";
            // 
            // UserControlSourceCode
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.richTextBoxSourceCode);
            this.Name = "UserControlSourceCode";
            this.Size = new Size(483, 406);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
