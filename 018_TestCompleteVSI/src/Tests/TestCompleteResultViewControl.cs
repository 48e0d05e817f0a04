/*
 * Shows a TestCompleteResult in the WebBrowser created by InitializeComponent. LoadResult keeps a
 * clone of the result and points the browser at the path from the clone's ResultFileName. That
 * read writes the stored bytes to a temporary .mht file the first time and reuses it after.
 */
using System;
using System.Windows.Forms;

namespace TestComplete.VSI.Tests
{
    public partial class TestCompleteResultViewControl : UserControl
    {
        private TestCompleteResult m_result = null;

        internal TestCompleteResultViewControl()
        {
            InitializeComponent();
        }

        protected IServiceProvider VSServiceProvider
        {
            get
            {
                return TestCompletePackage.Instance;
            }
        }

        internal TestCompleteResult Result
        {
            get { return m_result; }
        } // property Result

        internal void LoadResult(TestCompleteResult result)
        {
            if (result == null)
            {
                throw new ArgumentNullException("result");
            }
            m_result = (TestCompleteResult)result.Clone();
            string resultfilename = m_result.ResultFileName;
            resultBrowser.Url = new Uri(resultfilename);
        } // method LoadResult
    }
}
