/*
 * Shows a small always-on-top dialog asking whether to enroll the current page. Clicking OK shows
 * a wait cursor and "Processing..." status, pauses, then raises OnEnrollPage synchronously before
 * restoring the buttons and "Ready" status. OK never closes the dialog, so several pages can be
 * enrolled in one session. With the control box hidden, the Finish button, which carries
 * DialogResult.Cancel, is the only shown way to close it when it is shown modally.
 */
namespace Renroria.Web.Crawler
{
   using System;
   using System.Drawing;
   using System.Threading;
   using System.Windows.Forms;
   
    public class CrawlerInteractionsDlg : System.Windows.Forms.Form
    {
        /// <summary>
        /// Raised synchronously on the UI thread when OK is clicked; handlers block the dialog
        /// until they return.
        /// </summary>
        public event OnEnrollPageEventHandler OnEnrollPage;
        /// <summary>
        /// The delegate takes no arguments, so handlers get no sender or page from the dialog.
        /// </summary>
        public delegate void OnEnrollPageEventHandler ();
        
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        private System.Windows.Forms.Button bntOK;
        private System.Windows.Forms.Button bntCancel;
        private System.Windows.Forms.Label lblQuestion;
        private System.Windows.Forms.StatusStrip statusStrip;
        private System.Windows.Forms.ToolStripStatusLabel lblStatusLabel;
        
        public CrawlerInteractionsDlg()
        {
            InitializeComponent();
        }

        private void InteractionsDlg_Load(object sender, System.EventArgs e)
        {
            this.lblQuestion.Focus();
        }

        private void bntOK_Click(object sender, System.EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            
            // Both buttons are disabled so the page cannot be enrolled twice or the dialog closed
            // while the handler runs.
            bntCancel.Enabled = false;
            bntOK.Enabled = false;
            
            lblStatusLabel.Text = "Processing...";
            
            // Forces the status text to repaint now, since the UI thread is blocked until the
            // handler finishes.
            statusStrip.Update();
            // Blocks the UI thread for one second before raising the event.
            Thread.Sleep(1000);
            
            // With no handler attached, the click still shows the status and delay but enrolls
            // nothing.
            if (OnEnrollPage != null) {
                OnEnrollPage();
            }

            // If a handler throws, these restoring lines are skipped, leaving both buttons
            // disabled and the status at "Processing...".
            bntCancel.Enabled = true;
            bntOK.Enabled = true;
            
            lblStatusLabel.Text = "Ready";
            statusStrip.Update();
            
            Cursor.Current = Cursors.Default;
        }

        protected override void Dispose( bool disposing )
        {
            if (disposing && components != null) {
                components.Dispose();
            }
            
            base.Dispose(disposing);
        }

        /// <summary>
        /// StartPosition is Manual and no Location is set here, so placement is left to the caller.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CrawlerInteractionsDlg));
            this.bntOK = new System.Windows.Forms.Button();
            this.bntCancel = new System.Windows.Forms.Button();
            this.lblQuestion = new System.Windows.Forms.Label();
            this.statusStrip = new System.Windows.Forms.StatusStrip();
            this.lblStatusLabel = new System.Windows.Forms.ToolStripStatusLabel();
            this.statusStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // bntOK
            // 
            this.bntOK.Location = new System.Drawing.Point(62, 49);
            this.bntOK.Name = "bntOK";
            this.bntOK.Size = new System.Drawing.Size(75, 23);
            this.bntOK.TabIndex = 2;
            this.bntOK.Text = "OK";
            this.bntOK.UseVisualStyleBackColor = true;
            this.bntOK.Click += new System.EventHandler(this.bntOK_Click);
            // 
            // bntCancel
            // 
            this.bntCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.bntCancel.Location = new System.Drawing.Point(145, 49);
            this.bntCancel.Name = "bntCancel";
            this.bntCancel.Size = new System.Drawing.Size(75, 23);
            this.bntCancel.TabIndex = 3;
            this.bntCancel.Text = "Finish";
            this.bntCancel.UseVisualStyleBackColor = true;
            // 
            // lblQuestion
            // 
            this.lblQuestion.AutoSize = true;
            this.lblQuestion.Location = new System.Drawing.Point(54, 27);
            this.lblQuestion.Name = "lblQuestion";
            this.lblQuestion.Size = new System.Drawing.Size(176, 13);
            this.lblQuestion.TabIndex = 1;
            this.lblQuestion.Text = "Do you want to enroll current page?";
            // 
            // statusStrip
            // 
            this.statusStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lblStatusLabel});
            this.statusStrip.Location = new System.Drawing.Point(8, 91);
            this.statusStrip.Name = "statusStrip";
            this.statusStrip.Size = new System.Drawing.Size(268, 22);
            this.statusStrip.SizingGrip = false;
            this.statusStrip.TabIndex = 4;
            this.statusStrip.Text = "statusStrip";
            // 
            // lblStatusLabel
            // 
            this.lblStatusLabel.Name = "lblStatusLabel";
            this.lblStatusLabel.Size = new System.Drawing.Size(39, 17);
            this.lblStatusLabel.Text = "Ready";
            // 
            // CrawlerInteractionsDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(284, 121);
            this.ControlBox = false;
            this.Controls.Add(this.lblQuestion);
            this.Controls.Add(this.bntOK);
            this.Controls.Add(this.statusStrip);
            this.Controls.Add(this.bntCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CrawlerInteractionsDlg";
            this.Padding = new System.Windows.Forms.Padding(8);
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "FenleLia";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.InteractionsDlg_Load);
            this.statusStrip.ResumeLayout(false);
            this.statusStrip.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
