/*
 * Supplies the editor the test framework opens for this test type: each document gets a new
 * TestCompleteTestEditorControl inside a TuipEditorWindowPane tied to this factory's Guid, with a
 * fixed caption and an empty command UI Guid.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.TestTools.Vsip;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.TestTools.Tips.TuipPackage;

namespace TestComplete.VSI.Tests
{
	[Guid(TestCompleteConsts.TestCompleteTestEditorFactoryID)]
	class TestCompleteTestEditorFactory : EditorFactory
	{
		public TestCompleteTestEditorFactory()
		{
		}

		protected override string EditorCaption
		{
			get
			{
				return TestCompleteConsts.TestEditorCaption;
			}
		}

		protected override Guid GuidCmdUI
		{
			get
			{
				return Guid.Empty;
			}
		}

		protected override WindowPane CreateEditor(string monikerDocument)
		{
			TestCompleteTestEditorControl control = new TestCompleteTestEditorControl(
					this.VSServiceProvider);
			return new TuipEditorWindowPane(this.GetType().GUID, control, this.VSServiceProvider);
		}
	}
}
