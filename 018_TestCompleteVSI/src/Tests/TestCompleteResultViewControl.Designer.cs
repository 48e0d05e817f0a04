using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace TestComplete.VSI.Tests
{
    partial class TestCompleteResultViewControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.WebBrowser resultBrowser;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.resultBrowser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // resultBrowser
            // 
            this.resultBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.resultBrowser.Location = new System.Drawing.Point(0, 0);
            this.resultBrowser.Name = "webBrowser";
            this.resultBrowser.Size = new System.Drawing.Size(292, 266);
            this.resultBrowser.TabIndex = 0;
            // 
            // TestCompleteResultViewControl
            // 
            this.ClientSize = new System.Drawing.Size(292, 266);
            this.Controls.Add(this.resultBrowser);
            this.Name = "TestComplete Results";
            this.ResumeLayout(false);

        }

        #endregion
    }
}
