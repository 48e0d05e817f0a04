namespace TestComplete.VSI
{
    /// <summary>
    /// User-facing messages; the ones with {0} and {1} are format strings meant for string.Format.
    /// </summary>
    class TestCompleteMessages
    {
        public const string TCIsNotReadyOpen = "TestComplete or TestExecute is unable to open the project now. Please try again later.";
        /// <summary>
        /// A non-breaking space keeps "the" together with the quoted file name when the text wraps.
        /// </summary>
        public const string NoResults = "Unable to get the test results. To get more information, see the log in the\u00A0\"{0}\" file.";

        public const string FeatureIsNotAllowed = "Unable to check the license for Visual Studio integration.";
        public const string CantOpenProject = "Unable to open the project {0}.";
        public const string CantOpenProject_Silent = "Unable to open the project {0}.\nSee the silent mode log at \"{1}\" to determine the reason.";
        public const string Error_DialogTitle = "Error";
        public const string FeatureName = "Integration into Microsoft Visual Studio";
    }
}
