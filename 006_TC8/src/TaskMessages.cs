/*
 * Holds the fixed texts the build task writes to the build log for log-path problems and for the
 * final test outcome.
 */
namespace TC8
{
    static class TaskMessages
    {
        public const string RelativeLogPathError = "The specified path to the exported log is relative. The log will not be created, because the path, if specified, must be absolute.";
        public const string InvalidLogPathError = "The specified path to the exported log is invalid.";
        public const string TestsExecutionFailedError = "Test execution failed.";
        public const string TestsExecutionSuccessMsg = "Test execution succeeded.";
    }
}
