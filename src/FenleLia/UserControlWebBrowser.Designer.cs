using System;
using System.Collections.Generic;

namespace FenleLia
{
    partial class UserControlWebBrowser
    {
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.WebBrowser webBrowserCtrl;

        public void UpdateWebBrowserByText(List<string> listOfLines)
        {
            this.webBrowserCtrl.DocumentText = String.Join(String.Empty, listOfLines);
        }

        public void UpdateWebBrowserByURL(string filePath)
        {
            this.webBrowserCtrl.Url = new Uri(filePath);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.webBrowserCtrl = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // webBrowserCtrl
            // 
            this.webBrowserCtrl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowserCtrl.Location = new System.Drawing.Point(0, 0);
            this.webBrowserCtrl.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowserCtrl.Name = "webBrowserCtrl";
            this.webBrowserCtrl.Size = new System.Drawing.Size(379, 437);
            this.webBrowserCtrl.TabIndex = 1;
            // 
            // UserControlWebBrowser
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.webBrowserCtrl);
            this.Name = "UserControlWebBrowser";
            this.Size = new System.Drawing.Size(379, 437);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
