using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace FenleLia
{
    /// <summary>
    /// Shows the screenshot of the script builder's current page, beside the builder.
    /// </summary>
    public class ScriptBuilderPreviewDlg : Form
    {
        private Size parentSize;
        private Point parentLocation;
        private PictureBox pictureBox;

        public ScriptBuilderPreviewDlg()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The preview takes the height of the builder.
        /// </summary>
        public Size ParentSize
        {
            set
            {
                parentSize = value;
                this.Size = new Size(this.Size.Width, value.Height);
                PlaceBesideParent();
            }
        }

        /// <summary>
        /// The preview stands right of the builder.
        /// </summary>
        public Point ParentLocation
        {
            set
            {
                parentLocation = value;
                PlaceBesideParent();
            }
        }

        /// <summary>
        /// Shows the PNG at the path; the file is read at once, so it stays free to be replaced.
        /// </summary>
        public void ShowPicture(string pngPath)
        {
            using (var stream = File.OpenRead(pngPath))
            using (var image = Image.FromStream(stream))
            {
                pictureBox.Image = new Bitmap(image);
            }
        }

        private void PlaceBesideParent()
        {
            this.Location = new Point(parentLocation.X + parentSize.Width, parentLocation.Y);
        }

        private void InitializeComponent()
        {
            this.pictureBox = new PictureBox();
            this.SuspendLayout();
            // 
            // pictureBox
            // 
            this.pictureBox.Dock = DockStyle.Fill;
            this.pictureBox.Name = "pictureBox";
            this.pictureBox.SizeMode = PictureBoxSizeMode.Zoom;
            // 
            // ScriptBuilderPreviewDlg
            // 
            this.ClientSize = new Size(480, 600);
            this.Controls.Add(this.pictureBox);
            this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
            this.Name = "ScriptBuilderPreviewDlg";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.Manual;
            this.Text = "Preview";
            this.ResumeLayout(false);
        }
    }
}
