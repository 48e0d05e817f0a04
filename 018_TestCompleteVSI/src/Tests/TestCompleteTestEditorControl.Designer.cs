using System.Drawing;
using System.Windows.Forms;

namespace TestComplete.VSI.Tests
{
    partial class TestCompleteTestEditorControl
    {
        private DevExpress.XtraTreeList.TreeList testTreeView;
        private DevExpress.XtraTreeList.Columns.TreeListColumn testNameColumn;
        private DevExpress.XtraTreeList.Columns.TreeListColumn testDescriptionColumn;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox projectTextBox;
        private System.Windows.Forms.Button selectProjectButton;
        private System.Windows.Forms.Button refreshProjectButton;
        private System.Windows.Forms.Button editProjectButton;
        private System.Windows.Forms.RadioButton testCompleteRB;
        private System.Windows.Forms.RadioButton testExecuteRB;
        private System.Windows.Forms.GroupBox runWithGroupBox;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.projectTextBox = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.selectProjectButton = new System.Windows.Forms.Button();
            this.refreshProjectButton = new System.Windows.Forms.Button();
            this.editProjectButton = new System.Windows.Forms.Button();
            this.testCompleteRB = new System.Windows.Forms.RadioButton();
            this.testExecuteRB = new System.Windows.Forms.RadioButton();
            this.runWithGroupBox = new System.Windows.Forms.GroupBox();
            this.testTreeView = new DevExpress.XtraTreeList.TreeList();
            this.testNameColumn = new DevExpress.XtraTreeList.Columns.TreeListColumn();
            this.testDescriptionColumn = new DevExpress.XtraTreeList.Columns.TreeListColumn();
            ((System.ComponentModel.ISupportInitialize)(this.testTreeView)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // imageList
            // 
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(
                "TestComplete.VSI.Properties.Resources", System.Reflection.Assembly.GetExecutingAssembly());
            System.Windows.Forms.ImageList imageList = new System.Windows.Forms.ImageList();
            imageList.Images.Add((Bitmap)resources.GetObject("checked_bmp"));
            imageList.Images.Add((Bitmap)resources.GetObject("unchecked_bmp"));
            imageList.Images.Add((Bitmap)resources.GetObject("grayed_bmp"));
            imageList.TransparentColor = System.Drawing.Color.Fuchsia;
            //
            // panel1
            //
            panel1.Controls.Add(this.label1);
            panel1.Controls.Add(this.projectTextBox);
            panel1.Controls.Add(this.selectProjectButton);
            panel1.Controls.Add(this.refreshProjectButton);
            panel1.Controls.Add(this.editProjectButton);
            panel1.Controls.Add(this.runWithGroupBox);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(730, 83);
            this.panel1.TabIndex = 6;
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Location = new System.Drawing.Point(7, 10);
            label1.Name = "label1";
            label1.TabIndex = 0;
            label1.Text = "TestComplete Project:";
            // 
            // projectTextBox
            // 
            projectTextBox.Location = new System.Drawing.Point(7, label1.Location.Y + label1.Size.Height + 5);
            projectTextBox.Name = "projectTextBox";
            projectTextBox.Size = new System.Drawing.Size(241, 20);
            projectTextBox.TabIndex = 1;
            projectTextBox.ReadOnly = true;
            //
            // selectProjectButton
            //
            selectProjectButton.Location = new System.Drawing.Point(projectTextBox.Location.X + projectTextBox.Size.Width + 5, projectTextBox.Location.Y);
            selectProjectButton.Name = "selectProjectButton";
            selectProjectButton.Text = "...";
            selectProjectButton.Width = 35;
            selectProjectButton.TabIndex = 2;
            selectProjectButton.Click += selectProjectButton_Click;
            //
            // refreshProjectButton
            //
            refreshProjectButton.Location = new System.Drawing.Point(selectProjectButton.Location.X + 15 + selectProjectButton.Size.Width, projectTextBox.Location.Y);
            refreshProjectButton.Name = "refreshProjectButton";
            refreshProjectButton.AutoSize = true;
            refreshProjectButton.TabIndex = 3;
            refreshProjectButton.Text = "Refresh";
            refreshProjectButton.Click += refreshProjectButton_Click;
            //
            // editProjectButton
            //
            editProjectButton.Location = new System.Drawing.Point(refreshProjectButton.Location.X + 5 + refreshProjectButton.Size.Width, projectTextBox.Location.Y);
            editProjectButton.Name = "editProjectButton";
            editProjectButton.AutoSize = true;
            editProjectButton.Text = "Edit Project..";
            editProjectButton.TabIndex = 4;
            editProjectButton.Click += editProjectButton_Click;

            // 
            // testCompleteRB
            // 
            this.testCompleteRB.AutoSize = true;
            this.testCompleteRB.Location = new System.Drawing.Point(16, 20);
            this.testCompleteRB.Name = "testCompleteRB";
            this.testCompleteRB.Size = new System.Drawing.Size(86, 17);
            this.testCompleteRB.TabIndex = 1;
            this.testCompleteRB.Checked = true;
            this.testCompleteRB.Text = "TestComplete";
            // 
            // testExecuteRB
            // 
            this.testExecuteRB.AutoSize = true;
            this.testExecuteRB.Location = new System.Drawing.Point(16, 44);
            this.testExecuteRB.Name = "testExecuteRB";
            this.testExecuteRB.Size = new System.Drawing.Size(81, 17);
            this.testExecuteRB.TabIndex = 2;
            this.testExecuteRB.Text = "TestExecute";
            this.testExecuteRB.CheckedChanged += executorRB_CheckedChanged;
            //
            // runWithGroupBox
            //
            this.runWithGroupBox.Controls.Add(this.testExecuteRB);
            this.runWithGroupBox.Controls.Add(this.testCompleteRB);
            this.runWithGroupBox.Location = new System.Drawing.Point(editProjectButton.Location.X + 15 + editProjectButton.Size.Width, 4);
            this.runWithGroupBox.AutoSize = false;
            this.runWithGroupBox.Name = "runWithGroupBox";
            this.runWithGroupBox.Size = new System.Drawing.Size(150, 70);
            this.runWithGroupBox.TabIndex = 3;
            this.runWithGroupBox.TabStop = false;
            this.runWithGroupBox.Text = "Execute With";
            // 
            // testTreeList
            // 
            this.testTreeView.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Left)
                        | AnchorStyles.Right)); 
            this.testTreeView.Columns.AddRange(new DevExpress.XtraTreeList.Columns.TreeListColumn[] {
            this.testNameColumn,
            this.testDescriptionColumn});
            this.testTreeView.Location = new System.Drawing.Point(0, 84);
            this.testTreeView.Name = "testTreeList";
            this.testTreeView.Size = new System.Drawing.Size(500, 377);
            this.testTreeView.StateImageList = imageList;
            this.testTreeView.TabIndex = 4;
            this.testTreeView.Text = "testTreeList";
            this.testTreeView.MouseDown += new System.Windows.Forms.MouseEventHandler(this.testTreeList_MouseDown);
            this.testTreeView.GetStateImage += new DevExpress.XtraTreeList.GetStateImageEventHandler(this.testTreeList_GetStateImage);
            this.testTreeView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.testTreeList_KeyDown);
            // 
            // testNameColumn
            // 
            this.testNameColumn.Caption = "Name";
            this.testNameColumn.FieldName = "Name";
            this.testNameColumn.Name = "testNameColumn";
            this.testNameColumn.Options = ((DevExpress.XtraTreeList.Columns.ColumnOptions)(((DevExpress.XtraTreeList.Columns.ColumnOptions.CanFiltered | DevExpress.XtraTreeList.Columns.ColumnOptions.CanSorted) 
            | DevExpress.XtraTreeList.Columns.ColumnOptions.ShowInCustomizationForm)));
            this.testNameColumn.VisibleIndex = 0;
            // 
            // testDescriptionColumn
            // 
            this.testDescriptionColumn.Caption = "Description";
            this.testDescriptionColumn.FieldName = "Description";
            this.testDescriptionColumn.Name = "testDescriptionColumn";
            this.testDescriptionColumn.Options = ((DevExpress.XtraTreeList.Columns.ColumnOptions)(((DevExpress.XtraTreeList.Columns.ColumnOptions.CanFiltered | DevExpress.XtraTreeList.Columns.ColumnOptions.CanSorted) 
            | DevExpress.XtraTreeList.Columns.ColumnOptions.ShowInCustomizationForm)));
            this.testDescriptionColumn.VisibleIndex = 1;
            // 
            // TestCompleteTestEditorControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(5, 13);
            this.ClientSize = new System.Drawing.Size(500, 450);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.testTreeView);
            this.Name = "Form1";
            this.Text = "Form1";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.testTreeView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
