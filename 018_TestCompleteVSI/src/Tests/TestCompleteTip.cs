using System;
using System.Runtime.InteropServices;
using System.Collections;
using Microsoft.VisualStudio.TestTools.Common;

namespace TestComplete.VSI.Tests
{
	[Guid(TestCompleteConsts.TipID)]
	public class TestCompleteTip : ITip, IDisposable
	{
		private ITmi tmi = null;

		public TestCompleteTip(ITmi tmiInstance)
		{
			tmi = tmiInstance;
		}

		public void BeforeRemoveTestRun(Guid runId)
		{
		}

		public TestType TestType
		{
			get
			{
				return TestCompleteTest.GlobalTestType;
			}
		}

		/// <summary>
		/// Every object read takes the file name without extension as Name, for example "Login.xml"
		/// gives "Login". The full path becomes Storage. A read object that is not an ITestElement
		/// throws InvalidCastException.
		/// </summary>
		public ICollection Load(string strLocation, ProjectData projectData, IWarningHandler warningHandler)
		{
			//Create the reader to load the object model.
			XmlTestReader reader = new XmlTestReader();
			// Load the objects from the location
			object[] xmlObjects = reader.Read(strLocation);

			// Create the list that will be returned to the caller.
			ArrayList list = new ArrayList(xmlObjects.Length);

			//Go through the objects that were just read from file and populate the returned list.
			for (int i = 0; i < xmlObjects.Length; i++)
			{
				//Read the top level objects (TestElementBase as they are the protocol independent classes).
				ITestElement test = (ITestElement)xmlObjects[i];
				test.Name = System.IO.Path.GetFileNameWithoutExtension(strLocation);
				test.Storage = strLocation;
				test.ProjectData = projectData;

				//List the classes in the list to be returned.
				list.Add(xmlObjects[i]);
			}

			//Return the generated object(s).
			return list;
		}

		/// <summary>
		/// projectData is not used. All tests are written to the one location.
		/// </summary>
		public void Save(ITestElement[] rgTests, string strLocation, ProjectData projectData)
		{
			// Use XmlTestWriter to serialize the UBT.

			XmlTestWriter writer = new XmlTestWriter();
			writer.Write(strLocation, rgTests);
		}

		/// <summary>
		/// The received result replaces the in-memory one, and inMemory is ignored.
		/// </summary>
		public TestResult MergeResults(TestResult inMemory, TestResultMessage fromTheWire)
		{
			return (TestResult)fromTheWire;
		}

		public void Unload(string location, IWarningHandler warningHandler)
		{
			// Called when the TestElement is unloaded from memory.
		}

		public void Reset()
		{
		}

		#region IDisposable Members

		public void Dispose()
		{
			this.tmi = null;
		}

		#endregion

	}
}
