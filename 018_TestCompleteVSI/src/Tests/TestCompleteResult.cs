/*
 * Extends the Visual Studio TestResult with an attached result file. Setting ResultFileName reads
 * the file's bytes into a FileHandle, Save writes them as a base64 Data attribute on a ResultData
 * child element, and Load reads them back. Reading ResultFileName writes the bytes to a temporary
 * .mht file on first access and returns its path; the handle's finalizer deletes that file. Clones
 * share the same FileHandle, so they share both the bytes and the temporary file.
 */
using System;
using System.IO;
using System.Xml;
using Microsoft.VisualStudio.TestTools.Common;
using Microsoft.VisualStudio.TestTools.Common.Xml;

namespace TestComplete.VSI.Tests
{
    [Serializable]
    public class TestCompleteResult : TestResult, IXmlTestStoreCustom
    {

        [Serializable]
        private class FileHandle
        {
            private const string EntryElementName = "ResultData";
            private const string DataAttributeName = "Data";
            /// <summary>
            /// Raw bytes of the result file; null means there is no data, and Save then writes no
            /// ResultData element.
            /// </summary>
            private byte[] contents = null;

            /// <summary>
            /// Null means the temporary file has not been written yet, and "" means it was checked
            /// and there were no contents. Because the field is not serialized, a deserialized
            /// handle writes a fresh temporary file on its next ResultFile read.
            /// </summary>
            [NonSerialized]
            private string tmpFileName = null;

            public FileHandle()
            {
            }

            public FileHandle(string filePath)
            {
                contents = File.ReadAllBytes(filePath);
            }

            ~FileHandle()
            {
                // Nothing to delete when no file was written ("" or null).
                if (tmpFileName != null && !"".Equals(tmpFileName))
                {
                    File.Delete(tmpFileName);
                }
            }

            public void Load(XmlElement element)
            {
                // Clears old state first so a temporary file written for the previous contents
                // does not outlive them.
                contents = null;

                if (tmpFileName != null && !"".Equals(tmpFileName))
                {
                    File.Delete(tmpFileName);
                }
                tmpFileName = null;

                XmlNodeList nodes = element.ChildNodes;
                for (int i = 0; i < nodes.Count; i++)
                {
                    XmlNode node = nodes.Item(i);
                    // Only the first ResultData child is examined, because of the break below; if
                    // it has no Data attribute, contents stays null.
                    if (node.Name == EntryElementName)
                    {
                        foreach (XmlAttribute attr in node.Attributes)
                        {
                            if (attr.Name == DataAttributeName)
                            {
                                string data = attr.Value;
                                // Base64 turns every 4 characters into up to 3 bytes, so a
                                // 4-character value gives 3 bytes.
                                contents = Convert.FromBase64CharArray(data.ToCharArray(), 0, data.Length);
                            }
                        }
                        break;
                    }
                }
            }

            public void Save(XmlElement element)
            {
                if (contents != null)
                {
                    XmlElement entryElement = element.OwnerDocument.CreateElement(EntryElementName, TestCompleteConsts.XmlNamespaceUri);
                    entryElement.SetAttribute(DataAttributeName, Convert.ToBase64String(contents));
                    element.AppendChild(entryElement);
                }
            }

            public string ResultFile
            {
                get
                {
                    // The path is computed once and cached, so repeated reads return the same file
                    // without rewriting it.
                    if (tmpFileName == null)
                    {
                        if (this.contents == null)
                        {
                            tmpFileName = "";
                        }
                        else
                        {
                            // GetTempFileName creates an empty placeholder file; that file is
                            // deleted and only its name is reused with an .mht extension, so the
                            // browser treats the written bytes as MHTML.
                            tmpFileName = Path.GetTempFileName();
                            File.Delete(tmpFileName);
                            tmpFileName = Path.ChangeExtension(tmpFileName, ".mht");
                            File.WriteAllBytes(tmpFileName, contents);
                        }
                    }
                    return tmpFileName;
                }
            }
        }

        /// <summary>
        /// Stays null until ResultFileName is set or Load or Save runs.
        /// </summary>
        private FileHandle fileHandle = null;

        private TestCompleteResult() { }

        public TestCompleteResult(string computerName, Guid runId, ITestElement test)
            : base(computerName, runId, test)
        {
        }

        protected TestCompleteResult(TestCompleteResult copy)
            : base(copy)
        {
            // Copies the reference, not the bytes, so the copy and the original share one handle
            // and one temporary file.
            fileHandle = copy.fileHandle;
        }

        public override object Clone()
        {
            return new TestCompleteResult(this);
        }

        public override void Load(XmlElement element, XmlTestStoreParameters parameters)
        {
            base.Load(element, parameters);

            // An empty handle is created so a result loaded without ResultData still answers
            // ResultFileName with "".
            if (fileHandle == null)
                fileHandle = new FileHandle();

            fileHandle.Load(element);
        }

        public override void Save(XmlElement element, XmlTestStoreParameters parameters)
        {
            base.Save(element, parameters);

            // With a fresh empty handle, only the base result data is written.
            if (fileHandle == null)
                fileHandle = new FileHandle();

            fileHandle.Save(element);
        }

        #region IXmlTestStoreCustom methods

        public string ElementName
        {
            // Uses the runtime type name, so a derived class would store itself under its own
            // element name.
            get { return this.GetType().Name; }
        }

        public string NamespaceUri
        {
            get { return TestCompleteConsts.XmlNamespaceUri; }
        }

        #endregion

        public string ResultFileName
        {
            get
            {
                // Returns "" both when no handle exists and when the handle holds no contents.
                if (fileHandle != null)
                    return fileHandle.ResultFile;
                else
                    return "";
            }
            set
            {
                // Reads the whole file at once, so later changes to the file on disk are not seen;
                // File.ReadAllBytes throws if the path cannot be read.
                fileHandle = new FileHandle(value);
            }
        }
    }
}
