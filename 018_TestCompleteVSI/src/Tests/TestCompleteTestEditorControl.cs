/*
 * Edits a TestCompleteTest inside Visual Studio's test editor framework: it shows the project
 * path, the choice of executing client, and a DevExpress tree mirroring the test's configuration
 * items. LoadTest copies the test's state into the controls and builds the tree. Each node's Tag
 * holds its TestsConfigurationItem, so toggling a node writes Enabled straight into the
 * configuration, recursively through its subtree. Selecting or refreshing the project goes through
 * UpdateConfig and then rebuilds the tree. Edits end in HandleChange, which also enables Refresh
 * and Edit Project only while the project file exists.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.TestTools.Common;
using Microsoft.VisualStudio.TestTools.Tips.TuipPackage;
using Microsoft.VisualStudio.TestTools.Vsip;

namespace TestComplete.VSI.Tests
{
    partial class TestCompleteTestEditorControl: TuipEditorControl
    {
        /// <summary>
        /// These Win32 window functions are used only by editProjectButton_Click to show and
        /// activate the opened tool's main window; handles are passed as the int that
        /// MainWindowHandle returns.
        /// </summary>
        [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall)] 
        private static extern void SwitchToThisWindow(int Handle, bool fAltTab); 

        [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall)] 
        private static extern bool IsWindowVisible(int Handle); 

        [DllImport("user32.dll", CallingConvention = CallingConvention.StdCall)] 
        private static extern bool SetForegroundWindow(int Handle); 

        [DllImport("user32.dll", CallingConvention=System.Runtime.InteropServices.CallingConvention.StdCall)]
        private static extern bool ShowWindowAsync(int Handle, int Cmd);

        /// <summary>
        /// These three indexes match the order in which InitializeComponent adds the checked,
        /// unchecked and grayed bitmaps to the state image list.
        /// </summary>
        static private int checkedImageIndex = 0;
        static private int uncheckedImageIndex = 1;
        static private int grayedImageIndex = 2;

        public TestCompleteTestEditorControl(Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider)
            : base(serviceProvider)
        {
            // Builds the controls and subscribes the click, key, mouse, state-image and
            // radio-button handlers.
            InitializeComponent();
        }

        protected override void LoadTest(Microsoft.VisualStudio.TestTools.Common.ITestElement test)
        {
            base.LoadTest(test);

            TestCompleteTest tcTest = test as TestCompleteTest;

            this.projectTextBox.Text = tcTest.TestCompleteProjectFile;
            // Setting these radio buttons can raise executorRB_CheckedChanged, which writes
            // ClientApp back to the test and calls HandleChange.
            this.testCompleteRB.Checked = (tcTest.ClientApp == TCClientApp.TestComplete);
            this.testExecuteRB.Checked = !this.testCompleteRB.Checked;
            // The tree is rebuilt before HandleControlChange so both reflect the newly loaded
            // test.
            FillTestTreeView();
            HandleControlChange();
        }

        public override string FileExtension
        {
            get { return TestCompleteConsts.TestFileExtension; }
        }

        public override string FilterName
        {
            get { return TestCompleteConsts.TestFileFilterName; }
        }

        /// <summary>
        /// Every edit in this control goes through here, so the button states are re-evaluated
        /// after each change.
        /// </summary>
        protected override void HandleChange() 
        {
            base.HandleChange();
            HandleControlChange();
        }

        internal TestCompleteTest CurrentEditingTest
        {
            // Null when the edited element is not a TestCompleteTest.
            get { return this.TestInEditing as TestCompleteTest; }
        }

        private void HandleControlChange()
        {
            // File.Exists is false for a null, empty or missing path, so a test without a valid
            // project disables both Refresh and Edit Project.
            if (File.Exists(CurrentEditingTest.TestCompleteProjectFile))
            {
                refreshProjectButton.Enabled = true;
                editProjectButton.Enabled = true;
            }
            else
            {
                refreshProjectButton.Enabled = false;
                editProjectButton.Enabled = false;
            }
        }

        private void SetNodeActive(DevExpress.XtraTreeList.Nodes.TreeListNode node, bool active)
        {
            // Sets the node's own item and then every descendant, depth first, to the same value.
            GetConfigItem(node).Enabled = active;
            foreach (DevExpress.XtraTreeList.Nodes.TreeListNode subNode in node.Nodes)
                SetNodeActive(subNode, active);
        }

        /// <summary>
        /// Checks descendants only, not the node itself, and searches the whole subtree. For
        /// example, an enabled parent whose enabled child has one disabled grandchild returns true
        /// for active == false. A node with no children returns false.
        /// </summary>
        private bool HasChildNodeWithStatus(DevExpress.XtraTreeList.Nodes.TreeListNode node, bool active)
        {
            TestsConfigurationItem ci = null;

            foreach (DevExpress.XtraTreeList.Nodes.TreeListNode childNode in node.Nodes)
            {
                ci = GetConfigItem(childNode);
                if (ci.Enabled == active ||
                    HasChildNodeWithStatus(childNode, active))
                    return true;
            }
            
            return false;
        }

        private TestsConfigurationItem GetConfigItem(DevExpress.XtraTreeList.Nodes.TreeListNode node)
        {
            // Returns null when the Tag holds anything other than a TestsConfigurationItem.
            return node.Tag as TestsConfigurationItem;
        }

        private void FillTestTreeView()
        {
            testTreeView.BeginUpdate();
            // Both locks are released in finally blocks, so the tree is unlocked even if adding a
            // node throws.
            try
            {
                testTreeView.BeginUnboundLoad();
                try
                {
                    // Clears and rebuilds from the top-level configuration items; AddTest recurses
                    // into their children.
                    testTreeView.Nodes.Clear();
                    for (int i = 0; i < this.CurrentEditingTest.Configuration.TestsCount; i++)
                    {
                        TestsConfigurationItem item = this.CurrentEditingTest.Configuration[i];
                        AddTest(null, item);
                    }
                }
                finally
                {
                    testTreeView.EndUnboundLoad();
                }
            }
            finally
            {
                testTreeView.EndUpdate();
            }
        }

        private void AddTest(DevExpress.XtraTreeList.Nodes.TreeListNode ownerNode, TestsConfigurationItem item)
        {
            // A parent id of -1 appends the node at the root level.
            DevExpress.XtraTreeList.Nodes.TreeListNode node = testTreeView.AppendNode(null, ownerNode != null ? ownerNode.Id : -1);
            // Column 0 is Name and column 1 is Description, matching the column order set in
            // InitializeComponent.
            node.SetValue(0, item.Name);
            node.SetValue(1, item.Description);
            // The Tag links the node to the live configuration item, so state changes in the tree
            // edit the test directly.
            node.Tag = item;
            for (int i = 0; i < item.TestsCount; i++)
                AddTest(node, item[i]);
        }

        private void selectProjectButton_Click(object sender, EventArgs e)
        {
            OpenFileDialog selectDialog = new OpenFileDialog();
            if (File.Exists(CurrentEditingTest.TestCompleteProjectFile))
            {
                selectDialog.InitialDirectory = Path.GetDirectoryName(CurrentEditingTest.TestCompleteProjectFile);
            }
            selectDialog.Filter = TestCompleteConsts.TestCompleteProjectFilter;
            selectDialog.FilterIndex = 0;
            selectDialog.RestoreDirectory = true;
            selectDialog.ValidateNames = true;
            if (selectDialog.ShowDialog() == DialogResult.OK)
            {
                string err = "";
                // The text box and tree are updated only when UpdateConfig succeeds; otherwise err
                // carries the message shown to the user and nothing else changes.
                if (CurrentEditingTest.UpdateConfig(selectDialog.FileName, ref err))
                {
                    projectTextBox.Text = selectDialog.FileName;
                    HandleChange();
                    FillTestTreeView();
                }
                else
                {
                    MessageBox.Show(err, "Error");
                }
            }
        }

        private void refreshProjectButton_Click(object sender, EventArgs e)
        {
            string err = "";
            // This overload takes no path and re-reads the test's current project; on failure only
            // the error message is shown.
            if (CurrentEditingTest.UpdateConfig(ref err))
            {
                HandleChange();
                FillTestTreeView();
            }
            else
            {
                MessageBox.Show(err, "Error");
            }
        }

        private void testTreeList_GetStateImage(object sender, DevExpress.XtraTreeList.GetStateImageEventArgs e)
        {
            TestsConfigurationItem item = GetConfigItem(e.Node);
            // A disabled node is always drawn unchecked, whatever its children are. An enabled
            // parent is drawn grayed when any descendant is disabled, and checked otherwise.
            if (item.Enabled)
            {
                if (e.Node.Nodes.Count > 0)
                {
                    bool grayed = HasChildNodeWithStatus(e.Node, false);
                    if (grayed)
                        e.NodeImageIndex = grayedImageIndex;
                    else
                        e.NodeImageIndex = checkedImageIndex;
                }
                else
                    e.NodeImageIndex = checkedImageIndex;
            }
            else
            {
                e.NodeImageIndex = uncheckedImageIndex;
            }
        }

        /// <summary>
        /// Space toggles the focused node and its subtree to the opposite of the focused node's own
        /// state, not each child's state individually. With no focused node it does nothing.
        /// </summary>
        private void testTreeList_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyData == Keys.Space && testTreeView.FocusedNode != null)
            {
                testTreeView.BeginUpdate();
                try
                {
                    SetNodeActive(testTreeView.FocusedNode, !GetConfigItem(testTreeView.FocusedNode).Enabled);
                }
                finally
                {
                    testTreeView.EndUpdate();
                }
                HandleChange();
            }
        }

        /// <summary>
        /// Only left clicks that land on the state image toggle the node. Clicks elsewhere are left
        /// to the tree's default handling.
        /// </summary>
        private void testTreeList_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                DevExpress.XtraTreeList.TreeListHitInfo hitInfo = testTreeView.GetHitInfo(new Point(e.X, e.Y));
                if (hitInfo.HitInfoType == DevExpress.XtraTreeList.HitInfoType.StateImage)
                {
                    testTreeView.BeginUpdate();
                    try
                    {
                        // The whole subtree takes the opposite of the clicked node's own state, so
                        // a grayed, enabled parent becomes fully disabled.
                        SetNodeActive(hitInfo.Node, !GetConfigItem(hitInfo.Node).Enabled);
                    }
                    finally
                    {
                        testTreeView.EndUpdate();
                    }
                    HandleChange();
                }
            }
        }

        private void editProjectButton_Click(object sender, EventArgs e)
        {
            if (File.Exists(CurrentEditingTest.TestCompleteProjectFile))
            {
                // Always opens the project in TCClientApp.TestComplete, whatever the Execute With
                // choice is; the using block disposes the connector when the method leaves it.
                using (TestCompleteConnector connector = new TestCompleteConnector(TCClientApp.TestComplete))
                {
                    if (connector.Initialized)
                    {
                        connector.NeedCallQuit = false;

                        connector.ProjectSuiteManager.Open(CurrentEditingTest.TestCompleteProjectFile);
                        connector.BaseManager.RunMode = TaqRunMode.aqmNormal;
                        IaqUIShell uiShell = connector.BaseManager.get_ManagersByString("{04FA5B4B-ED49-4678-A7CF-975F64D76058}") as IaqUIShell;
                        // When the client was hidden, it is made visible and its window is waited
                        // for and activated. When it was already visible, SwitchToThisWindow only
                        // brings the existing window forward.
                        if (!connector.ComManager.Visible)
                        {
                            connector.ComManager.Visible = true;
                            // A zero handle means there is no window to wait for, so the wait and
                            // the activation are skipped.
                            if (uiShell != null && uiShell.MainWindowHandle != 0)
                            {
                                // waiting for window visible
                                if (!IsWindowVisible(uiShell.MainWindowHandle))
                                {
                                    // Blocks the UI thread, polling every 500 ms for up to 60 s
                                    // until the tool's main window becomes visible, then waits one
                                    // more second before activating it.
                                    for (int waited = 0; !IsWindowVisible(uiShell.MainWindowHandle) && waited < 60000; waited += 500)
                                        System.Threading.Thread.Sleep(500); // wait while window is visible
                                    System.Threading.Thread.Sleep(1000); // wait for initialization
                                    // Foreground activation happens only on the path where the
                                    // window was not visible at first.
                                    SetForegroundWindow(uiShell.MainWindowHandle);
                                }
                                ShowWindowAsync(uiShell.MainWindowHandle, 3);
                            }
                        }
                        else if (uiShell != null)
                            SwitchToThisWindow(uiShell.MainWindowHandle, false);

                        if (uiShell != null)
                        {
                            // Releases the COM wrapper now rather than leaving it until garbage
                            // collection.
                            Marshal.ReleaseComObject(uiShell);
                            uiShell = null;
                        }
                    }
                }
            }
        }

        private void executorRB_CheckedChanged(object sender, EventArgs e)
        {
            // Reads testCompleteRB rather than the sender. Only testExecuteRB is subscribed, but
            // because both buttons share the group box, checking either one flips testExecuteRB
            // and raises this handler.
            if (this.testCompleteRB.Checked)
            {
                this.CurrentEditingTest.ClientApp = TCClientApp.TestComplete;
            }
            else
            {
                this.CurrentEditingTest.ClientApp = TCClientApp.TestExecute;
            }

            HandleChange();
        }
    }
}
