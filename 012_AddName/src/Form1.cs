/*
 * Runs a dialog whose first button makes the object returned by Connect.TC() visible, opens a
 * project suite through its Integration object and, if that succeeds, registers COM wrappers of
 * two in-process objects under the names LocalObjectVar and GlobalObjectVar through AddName on
 * Connect.Manager(). The other four buttons call methods on those same two objects directly, and
 * each method writes a log entry through the Log object of Connect.TC(). FTCStart records that
 * both registrations returned without throwing. On closing, that flag and a running-process check
 * decide whether RemoveName is called for both names. Every call to the external objects goes
 * through Visual Basic late binding, so member names are resolved only at run time.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using FensaRex.TestComplete;
using Microsoft.VisualBasic.CompilerServices;

namespace AddName
{
    public class Form1 : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox _GroupBox1;
        private System.Windows.Forms.Label _Label1;
        private System.Windows.Forms.GroupBox _GroupBox2;
        private System.Windows.Forms.Button _Button1;
        private System.Windows.Forms.GroupBox _GroupBox3;
        private System.Windows.Forms.Button _Button2;
        private System.Windows.Forms.Button _Button3;
        private System.Windows.Forms.TextBox _TextBox1;
        private System.Windows.Forms.Label _Label2;
        private System.Windows.Forms.GroupBox _GroupBox4;
        private System.Windows.Forms.Label _Label3;
        private System.Windows.Forms.TextBox _TextBox2;
        private System.Windows.Forms.Button _Button4;
        private System.Windows.Forms.Button _Button5;
        /// <summary>
        /// Built once in the constructor and kept for the form's lifetime. The same instance is
        /// wrapped for registration and called by the Execute buttons.
        /// </summary>
        TMyClass1 MyClass1;
        TMyClass2 MyClass2;
        /// <summary>
        /// Becomes true only after both AddName calls return without throwing, and Load clears it.
        /// It gates the RemoveName calls when the form closes.
        /// </summary>
        bool FTCStart;

        /// <summary>
        /// The object is passed to the native export as a COM interface and an interface object
        /// comes back. PreserveSig = false turns a failing HRESULT into a thrown exception instead
        /// of a return value.
        /// </summary>
        [DllImport("tcClrHook.dll", PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public static extern object CreateWrapper([MarshalAs(UnmanagedType.Interface)] object Obj);

        [STAThread]
        public static void Main()
        {
            System.Windows.Forms.Application.Run(new Form1());
        }

        public Form1()
        {
            // The handlers are attached before the components exist. Load fires only when the form
            // is first shown, so by then MyClass1 and MyClass2 are already built.
            this.Load += Form1_Load;
            this.Closing += Form1_Closing;

            InitializeComponent();
            MyClass1 = new TMyClass1();
            MyClass2 = new TMyClass2();
        }

        protected override void Dispose(bool disposing)
        {
            if(disposing) if(components != null) components.Dispose();
            base.Dispose(disposing);
        }

        internal virtual System.Windows.Forms.GroupBox GroupBox1
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _GroupBox1;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => _GroupBox1 = value;
        }

        internal virtual System.Windows.Forms.Label Label1
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _Label1;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => _Label1 = value;
        }

        internal virtual System.Windows.Forms.GroupBox GroupBox2
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _GroupBox2;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => _GroupBox2 = value;
        }

        internal virtual System.Windows.Forms.Button Button1
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _Button1;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // The handler is detached from the old button before the swap, so replacing the
                // control never leaves two subscriptions. Assigning null just removes the current
                // one.
                if(_Button1 != null) _Button1.Click -= Button1_Click;
                _Button1 = value;
                if(_Button1 != null) _Button1.Click += Button1_Click;
            }
        }

        internal virtual System.Windows.Forms.GroupBox GroupBox3
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _GroupBox3;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => _GroupBox3 = value;
        }

        internal virtual System.Windows.Forms.Button Button2
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _Button2;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if(_Button2 != null) _Button2.Click -= Button2_Click;
                _Button2 = value;
                if(_Button2 != null) _Button2.Click += Button2_Click;
            }
        }

        internal virtual System.Windows.Forms.Button Button3
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _Button3;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if(_Button3 != null) _Button3.Click -= Button3_Click;
                _Button3 = value;
                if(_Button3 != null) _Button3.Click += Button3_Click;
            }
        }

        internal virtual System.Windows.Forms.TextBox TextBox1
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _TextBox1;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => _TextBox1 = value;
        }

        internal virtual System.Windows.Forms.Label Label2
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _Label2;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => _Label2 = value;
        }

        internal virtual System.Windows.Forms.GroupBox GroupBox4
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _GroupBox4;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => _GroupBox4 = value;
        }

        internal virtual System.Windows.Forms.Label Label3
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _Label3;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => _Label3 = value;
        }

        internal virtual System.Windows.Forms.TextBox TextBox2
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _TextBox2;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => _TextBox2 = value;
        }

        internal virtual System.Windows.Forms.Button Button4
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _Button4;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if(_Button4 != null) _Button4.Click -= Button4_Click;
                _Button4 = value;
                if(_Button4 != null) _Button4.Click += Button4_Click;
            }
        }

        internal virtual System.Windows.Forms.Button Button5
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => _Button5;

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if(_Button5 != null) _Button5.Click -= Button5_Click;
                _Button5 = value;
                if(_Button5 != null) _Button5.Click += Button5_Click;
            }
        }

        /// <summary>
        /// Each group box and the form suspend layout while their children are placed, then resume
        /// without forcing a layout pass. Assigning Button1 to Button5 here runs their property
        /// setters, which is what attaches the Click handlers.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        void InitializeComponent()
        {
            GroupBox1 = new System.Windows.Forms.GroupBox();
            Label1 = new System.Windows.Forms.Label();
            GroupBox2 = new System.Windows.Forms.GroupBox();
            Button1 = new System.Windows.Forms.Button();
            GroupBox3 = new System.Windows.Forms.GroupBox();
            Label2 = new System.Windows.Forms.Label();
            TextBox1 = new System.Windows.Forms.TextBox();
            Button3 = new System.Windows.Forms.Button();
            Button2 = new System.Windows.Forms.Button();
            GroupBox4 = new System.Windows.Forms.GroupBox();
            Label3 = new System.Windows.Forms.Label();
            TextBox2 = new System.Windows.Forms.TextBox();
            Button4 = new System.Windows.Forms.Button();
            Button5 = new System.Windows.Forms.Button();
            GroupBox1.SuspendLayout();
            GroupBox2.SuspendLayout();
            GroupBox3.SuspendLayout();
            GroupBox4.SuspendLayout();
            SuspendLayout();
            GroupBox1.Controls.Add(Label1);
            GroupBox1.Location = new System.Drawing.Point(0, 8);
            GroupBox1.Name = "GroupBox1";
            GroupBox1.Size = new System.Drawing.Size(440, 40);
            GroupBox1.TabIndex = 0;
            GroupBox1.TabStop = false;
            Label1.Location = new System.Drawing.Point(8, 16);
            Label1.Name = "Label1";
            Label1.Size = new System.Drawing.Size(424, 16);
            Label1.TabIndex = 0;
            Label1.Text = "The example demonstrates the use of the AddName function of TestComplete.";
            Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            GroupBox2.Controls.Add(Button1);
            GroupBox2.Location = new System.Drawing.Point(1, 64);
            GroupBox2.Name = "GroupBox2";
            GroupBox2.Size = new System.Drawing.Size(438, 56);
            GroupBox2.TabIndex = 1;
            GroupBox2.TabStop = false;
            Button1.Location = new System.Drawing.Point(8, 16);
            Button1.Name = "Button1";
            Button1.Size = new System.Drawing.Size(424, 32);
            Button1.TabIndex = 0;
            Button1.Text = "Open the Demo Project and Register a New Name in TestComplete";
            GroupBox3.Controls.Add(Label2);
            GroupBox3.Controls.Add(TextBox1);
            GroupBox3.Controls.Add(Button3);
            GroupBox3.Controls.Add(Button2);
            GroupBox3.Location = new System.Drawing.Point(0, 136);
            GroupBox3.Name = "GroupBox3";
            GroupBox3.Size = new System.Drawing.Size(440, 128);
            GroupBox3.TabIndex = 2;
            GroupBox3.TabStop = false;
            GroupBox3.Text = "TMyClass1";
            Label2.Location = new System.Drawing.Point(8, 63);
            Label2.Name = "Label2";
            Label2.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            Label2.Size = new System.Drawing.Size(168, 16);
            Label2.TabIndex = 3;
            Label2.Text = "Parameter of Method1_2";
            TextBox1.Location = new System.Drawing.Point(184, 60);
            TextBox1.Name = "TextBox1";
            TextBox1.Size = new System.Drawing.Size(248, 20);
            TextBox1.TabIndex = 2;
            TextBox1.Text = "Default Parameter of Method1_2";
            Button3.Location = new System.Drawing.Point(8, 96);
            Button3.Name = "Button3";
            Button3.Size = new System.Drawing.Size(424, 24);
            Button3.TabIndex = 1;
            Button3.Text = "Execute Method1_2";
            Button2.Location = new System.Drawing.Point(8, 24);
            Button2.Name = "Button2";
            Button2.Size = new System.Drawing.Size(424, 24);
            Button2.TabIndex = 0;
            Button2.Text = "Execute Method1_1";
            GroupBox4.Controls.Add(Label3);
            GroupBox4.Controls.Add(TextBox2);
            GroupBox4.Controls.Add(Button4);
            GroupBox4.Controls.Add(Button5);
            GroupBox4.Location = new System.Drawing.Point(0, 296);
            GroupBox4.Name = "GroupBox4";
            GroupBox4.Size = new System.Drawing.Size(440, 128);
            GroupBox4.TabIndex = 3;
            GroupBox4.TabStop = false;
            GroupBox4.Text = "TMyClass2";
            Label3.Location = new System.Drawing.Point(8, 63);
            Label3.Name = "Label3";
            Label3.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            Label3.Size = new System.Drawing.Size(168, 16);
            Label3.TabIndex = 3;
            Label3.Text = "Parameter of Method2_2";
            TextBox2.Location = new System.Drawing.Point(184, 60);
            TextBox2.Name = "TextBox2";
            TextBox2.Size = new System.Drawing.Size(248, 20);
            TextBox2.TabIndex = 2;
            TextBox2.Text = "Default Parameter of Method2_2";
            Button4.Location = new System.Drawing.Point(8, 96);
            Button4.Name = "Button4";
            Button4.Size = new System.Drawing.Size(424, 24);
            Button4.TabIndex = 1;
            Button4.Text = "Execute Method2_2";
            Button5.Location = new System.Drawing.Point(8, 24);
            Button5.Name = "Button5";
            Button5.Size = new System.Drawing.Size(424, 24);
            Button5.TabIndex = 0;
            Button5.Text = "Execute Method2_1";
            AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            ClientSize = new System.Drawing.Size(448, 429);
            Controls.Add(GroupBox4);
            Controls.Add(GroupBox3);
            Controls.Add(GroupBox2);
            Controls.Add(GroupBox1);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Name = "Form1";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Add Method (VB.NET Example)";
            GroupBox1.ResumeLayout(false);
            GroupBox2.ResumeLayout(false);
            GroupBox3.ResumeLayout(false);
            GroupBox4.ResumeLayout(false);
            ResumeLayout(false);
        }

        void Button1_Click(object sender, EventArgs e)
        {
            // So that the script could not be executed while another is executing
            NewLateBinding.LateSetComplex(Connect.TC(), null, "Visible", new object[] { true }, null, null, false, true);
            // The Execute buttons stay disabled while the project is opened and the names are
            // registered, and the last four lines re-enable them.
            Button2.Enabled = false;
            Button3.Enabled = false;
            Button4.Enabled = false;
            Button5.Enabled = false;
            // Check if the Demo Project is opened in TestComplete and open it if necessary
            object integration = NewLateBinding.LateGet(Connect.TC(), null, "Integration", new object[0], null, null, null);
            // The relative path is resolved against the process's current directory, not the
            // executable's folder. Conversions.ToBoolean turns the late-bound result into a flag,
            // and false skips registration entirely.
            if (Conversions.ToBoolean(NewLateBinding.LateGet(integration, null, "OpenProjectSuite", new object[] { Path.GetFullPath(@"..\\TCProject\\AddName.pjs") }, null, null, null)))
            {
                NewLateBinding.LateCall(Connect.Sys(), null, "Refresh", new object[0], null, null, null, true);
                // These are declared outside the try so the finally block can release whichever
                // wrappers exist, even if the second CreateWrapper or an AddName call throws.
                object localObjectVar = null;
                object globalObjectVar = null;
                try
                {
                    // Create wrappers for an IDispatch interface of MyClass objects
                    localObjectVar = CreateWrapper(MyClass1);
                    globalObjectVar = CreateWrapper(MyClass2);
                    // Add a new name in TestComplete: a name stub for an object declared in a test script of local scope
                    object[] localNameArgs = new object[] { "LocalObjectVar", false, localObjectVar };
                    // This marks only the third argument as eligible for copy-back. After
                    // LateCall, element 2 is true if the callee took that argument by reference,
                    // and the next line then picks up the possibly replaced wrapper.
                    bool[] localNameCopyBack = new bool[] { false, false, true };
                    NewLateBinding.LateCall(Connect.Manager(), null, "AddName", localNameArgs, null, null, localNameCopyBack, true);
                    if(localNameCopyBack[2]) localObjectVar = localNameArgs[2];
                    // Add a new name in TestComplete: a name stub for an object declared in a test script of global scope
                    object[] globalNameArgs = new object[] { "GlobalObjectVar", true, globalObjectVar };
                    bool[] globalNameCopyBack = new bool[] { false, false, true };
                    NewLateBinding.LateCall(Connect.Manager(), null, "AddName", globalNameArgs, null, null, globalNameCopyBack, true);
                    if(globalNameCopyBack[2]) globalObjectVar = globalNameArgs[2];
                    // This is reached only if both AddName calls returned. A throw skips it, so
                    // the names are not removed on close.
                    FTCStart = true;
                }
                finally
                {
                    // This side's reference to each wrapper is released once registration is done.
                    // The IsComObject check skips values that are not runtime-callable wrappers,
                    // for which ReleaseComObject would throw.
                    if(localObjectVar != null && Marshal.IsComObject(localObjectVar)) Marshal.ReleaseComObject(localObjectVar);
                    if(globalObjectVar != null && Marshal.IsComObject(globalObjectVar)) Marshal.ReleaseComObject(globalObjectVar);
                }
            }
            Button2.Enabled = true;
            Button3.Enabled = true;
            Button4.Enabled = true;
            Button5.Enabled = true;
        }

        void Button2_Click(object sender, EventArgs e)
        {
            // This calls the instance directly rather than through the registered name. Method1_1
            // passes false to ShowMessage, so it logs an error entry.
            MyClass1.Method1_1();
        }

        void Button5_Click(object sender, EventArgs e)
        {
            // This works the same way as Button2 but on MyClass2. Method2_1 also logs an error
            // entry.
            MyClass2.Method2_1();
        }

        void Button3_Click(object sender, EventArgs e)
        {
            // The text box contents are passed unchanged, and an empty string is allowed. The text
            // is appended after "is called: " and logged as a normal message.
            MyClass1.Method1_2(TextBox1.Text);
        }

        void Button4_Click(object sender, EventArgs e)
        {
            // TextBox2's text goes to Method2_2, which logs it as a normal message in the same way
            // as Method1_2.
            MyClass2.Method2_2(TextBox2.Text);
        }

        void Form1_Load(object sender, EventArgs e)
        {
            // The flag is reset each time Load fires, so a fresh show starts with no registered
            // names recorded.
            FTCStart = false;
        }

        void Form1_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Processes are looked up by name, and the result is an empty array when none is
            // running.
            var TCProcess = System.Diagnostics.Process.GetProcessesByName("TestComplete");
            // The non-short-circuit & evaluates both sides, and with two plain bools the result
            // equals &&. Names are removed only if registration succeeded and the process is still
            // running; otherwise closing leaves them as they are.
            if ((FTCStart) & (TCProcess.Length > 0))
            {
                // Remove the added names from TestComplete
                object[] localNameArgs = new object[] { "LocalObjectVar" };
                // Each name is removed by the same string passed to AddName. If one side is
                // renamed without the other, that registration stays in place.
                NewLateBinding.LateCall(Connect.Manager(), null, "RemoveName", localNameArgs, null, null, null, true);
                object[] globalNameArgs = new object[] { "GlobalObjectVar" };
                NewLateBinding.LateCall(Connect.Manager(), null, "RemoveName", globalNameArgs, null, null, null, true);
            }
        }
    }
    
}
