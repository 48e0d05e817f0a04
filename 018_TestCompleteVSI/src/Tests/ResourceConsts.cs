/*
 * Holds fixed identifiers for the test type integration. TestCompleteResource has integer resource
 * IDs. TestCompleteConsts has the GUID strings, registry root, test file extension and dialog
 * filter, the XML namespace for stored results, and the product and executable names.
 * GetProductName maps a TCClientApp value to the display name shown to the user.
 */
using System;

namespace TestComplete.VSI.Tests
{
    internal class TestCompleteResource
    {
        public const int PackageLoadKey = 500;

        // Test-Type information
        public const int TestIcon			= 104;
        public const int TestName			= 101;
        public const int TestDescription	= 102;
        public const int TestBaseName		= 103;
        public const int TestEditorCaption	= 105;
        public const int TestNewItemLocation = 106;
        public const int TestNewItemBaseName = 107;
    }

    internal class TestCompleteConsts
    {
        public const string DefaultRegistryRoot         = @"Software\Microsoft\VisualStudio\9.0";
        public const string TestTypeID                  = @"2789B123-00E8-4aa3-B68D-9FBAB6DCB2E1";
        public const string TestConfigID                = @"E6B9D3D0-2BA5-4ea4-BCA6-4C9B10775559";
        public const string TestContainerID             = @"C206B422-85B5-4e22-8C17-79628175BBB6";
        public const string TipID                       = @"AC99F591-D289-479d-8AC0-6CF37FF3C001";

        public const string STestCompleteServiceID       = @"219C9067-49FC-410b-82DD-54EFEE89C88D";
        public const string TestCompleteTestEditorFactoryID  = @"1DC9FBDA-DFBA-4ec2-AB84-977250FB348D";
        public const string TestCompleteResultToolWindowID = @"D31C496F-0694-486d-9AC4-ABCAA433838B";

        /// <summary>
        /// The editor control's FileExtension and FilterName, the editor caption and the filter
        /// of the project file dialog.
        /// </summary>
        public const string TestFileExtension           = ".tc8test";
        public const string TestFileFilterName          = "TestComplete 8 Test";
        public const string TestEditorCaption           = "TestComplete 8 Test";
        /// <summary>
        /// Standard file dialog filter format of description|pattern pairs: the first pair lists
        /// both project extensions separated by a semicolon, and the second pair matches every
        /// file.
        /// </summary>
        public const string TestCompleteProjectFilter   = "TestComplete 8 project (*.mds; *.pjs)|*.mds;*.pjs|All files (*.*)|*.*";
        /// <summary>
        /// TestCompleteResult uses this both as its own element namespace and as the namespace of
        /// the ResultData child it writes, so stored results depend on this exact value.
        /// </summary>
        public const string XmlNamespaceUri             = "http://fensarex.com/schemas/VisualStudio/TestCompleteTest/2009/10";

        public const string ExportResultAdapter     = "{C32B59B0-6AD4-4921-A545-021C7B76E526}";

        public const string TestCompleteProductName     = "TestComplete";
        public const string TestExecuteProductName      = "TestExecute";
        public const string TestCompleteExeName         = "TestComplete";
        public const string TestExecuteExeName          = "TestExecute";

        public const string TestCompleteResultHasError  = "Test results contain errors";

        /// <summary>
        /// Composite format string; the caller supplies the product name for {0}.
        /// </summary>
        public const string CannotInitializeProduct    = "Cannot initialize {0}";

        public static string GetProductName(TCClientApp clientApp)
        {
            // Only TCClientApp.TestComplete gives the TestComplete name; any other value,
            // including an undefined enum value, falls through to the TestExecute name.
            if (clientApp == TCClientApp.TestComplete)
                return TestCompleteProductName;
            else
                return TestExecuteProductName;
        }
    }
}
