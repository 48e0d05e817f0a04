/*
 * Holds a tree of test items that mirrors the external tool's integration config, and stores it in
 * XML. TestContainer keeps the ordered child list and the recursive operations. TestsConfiguration
 * is the root and adds the config hash; each TestsConfigurationItem adds a name, moniker,
 * description and enabled flag, plus its own children. A tree is built from a live
 * ItcTestIntegrationConfig, deep-copied by copy constructors, and pushed back onto a config by
 * matching monikers. TestCompleteXMLSerializer writes the test's project file, client application
 * and this tree to a file and reads them back with Loading set, so the project file is accepted
 * without validation.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using Microsoft.VisualStudio.TestTools.Common;

namespace TestComplete.VSI.Tests
{
  /// <summary>
  /// Base class for both the root and each item, so an item's children are themselves containers
  /// and every recursive operation walks the same kind of list.
  /// </summary>
  [Serializable]
  [Guid(TestCompleteConsts.TestContainerID)]
  internal class TestContainer
  {
    protected List<TestsConfigurationItem> tests = new List<TestsConfigurationItem>();

    public TestContainer()
    {
    }

    /// <summary>
    /// Deep copy: each child goes through the item copy constructor, which in turn calls this
    /// constructor for its own children.
    /// </summary>
    public TestContainer(TestContainer from)
    {
      foreach (TestsConfigurationItem item in from.tests)
      {
        this.AddTest(new TestsConfigurationItem(item));
      }
    }


    internal void AddTest(TestsConfigurationItem item)
    {
      this.tests.Add(item);
    }

    /// <summary>
    /// Searches each top-level item and then its subtree before moving on to the next top-level
    /// item, and returns the first match. With duplicate monikers, the earliest item in that order
    /// wins; null means no match.
    /// </summary>
    internal TestsConfigurationItem FindTestItemByMoniker(string testMoniker)
    {
      foreach (TestsConfigurationItem item in tests)
      {
        if (item.Moniker == testMoniker)
          return item;
        else
        {
          TestsConfigurationItem res = null;
          if (item.FindChildByMoniker(testMoniker, ref res))
            return res;
        }
      }
      return null;
    }

    internal void Clear()
    {
      this.tests.Clear();
    }

    /// <summary>
    /// Only top-level items are checked, so an enabled child under a disabled top-level item does
    /// not count.
    /// </summary>
    public bool HasActiveTest()
    {
      for (int i = 0; i < this.tests.Count; i++)
      {
        if (this[i].Enabled)
          return true;
      }
      return false;
    }

    public int TestsCount
    {
        get
        {
            return this.tests.Count;
        }
    }

    public TestsConfigurationItem this[int index]
    {
        get
        {
            return this.tests[index];
        }
    }

    /// <summary>
    /// Walks the whole tree: each item sets its own flag on the target config and then recurses
    /// into its children.
    /// </summary>
    public virtual void ApplyToConfig(ItcTestIntegrationConfig toConfig)
    {
      foreach (TestsConfigurationItem child in this.tests)
      {
        child.ApplyToConfig(toConfig);
      }
    }
  }

  [Serializable]
  [Guid(TestCompleteConsts.TestConfigID)]
  internal class TestsConfiguration : TestContainer, ICloneable
  {
    [PersistenceElementName("ConfigHash")]
    private string configHash = "";

    #region Constructors

    public TestsConfiguration(ItcTestIntegrationConfig tcConfig)
    {
      // Stores the hash of the config this tree was built from; TestCompleteTest.IsConfigMismatch
      // and the adapter compare it with the tool's current hash.
      this.configHash = tcConfig.GetConfigHash();
      for (int i = 0; i < tcConfig.GetTestCount(); i++)
      {
        this.AddTest(new TestsConfigurationItem(tcConfig.GetTest(i)));
      }
    }

    public TestsConfiguration(TestsConfiguration copy)
        : base(copy)
    {
      this.configHash = copy.configHash;
    }

    public TestsConfiguration()
    {
    }

    #endregion

    #region Methods
    public object Clone()
    {
      return new TestsConfiguration(this);
    }
    #endregion

    #region Properties

    public string ConfigHash
    {
      get
      {
        return this.configHash;
      }
      set
      {
        this.configHash = value;
      }
    }

    #endregion

    public override void ApplyToConfig(ItcTestIntegrationConfig toConfig)
    {
        base.ApplyToConfig(toConfig);
    }


  }

  /// <summary>
  /// A single test node. Its fields carry PersistenceElementName attributes, but the file format
  /// written below uses the attribute names defined in TestCompleteXMLSerializer.
  /// </summary>
  [Serializable]
  internal class TestsConfigurationItem : TestContainer, ICloneable
  {
    [PersistenceElementName("TestName")]
    private string name = "";
    [PersistenceElementName("TestMoniker")]
    private string moniker = "";
    [PersistenceElementName("TestDescription")]
    private string description = "";
    [PersistenceElementName("TestEnabled")]
    private bool enabled = false;
    
    #region Constructors

    public TestsConfigurationItem()
    {
    }

    public TestsConfigurationItem(TestsConfigurationItem copy)
        : base(copy)
    {
      this.name = copy.name;
      this.description = copy.description;
      this.moniker = copy.moniker;
      this.enabled = copy.enabled;
    }

    /// <summary>
    /// Builds the subtree recursively from the tool's test node, keeping the tool's child order.
    /// </summary>
    public TestsConfigurationItem(ItcIntegrationTest tcTest)
    {
      this.name = "";
      this.moniker = "";
      this.description = "";
      this.enabled = false;
      this.name = tcTest.Name;
      this.moniker = tcTest.Moniker;
      this.description = tcTest.Description;
      this.enabled = tcTest.Enabled;
      for (int i = 0; i < tcTest.ChildCount; i++)
      {
        this.AddTest(new TestsConfigurationItem(tcTest.get_Child(i)));
      }
    }
    #endregion

    #region Methods

    public object Clone()
    {
      return new TestsConfigurationItem(this);
    }

    #endregion

    #region Properties

    internal string Name
    {
      get
      {
        return this.name;
      }
      set
      {
        this.name = value;
      }
    }

    internal string Description
    {
      get
      {
        return this.description;
      }
      set
      {
        this.description = value;
      }
    }

    internal string Moniker
    {
      get
      {
        return this.moniker;
      }
      set
      {
        this.moniker = value;
      }
    }

    internal bool Enabled
    {
      get
      {
        return this.enabled;
      }
      set
      {
        this.enabled = value;
      }
    }

    /// <summary>
    /// Depth-first search: each child is compared, then its own subtree is searched before the next
    /// sibling. item is written only on a match and is left untouched otherwise.
    /// </summary>
    internal bool FindChildByMoniker(string testMoniker, ref TestsConfigurationItem item)
    {
      foreach (TestsConfigurationItem child in this.tests)
      {
        if (child.moniker == testMoniker)
        {
          item = child;
          return true;
        }
        if (child.FindChildByMoniker(testMoniker, ref item))
          return true;
      }
      return false;
    }
        
    #endregion

    public override void ApplyToConfig(ItcTestIntegrationConfig toConfig)
    {
        // Matching is by moniker rather than by position, and a parent's flag is set before its
        // children's flags.
        ItcIntegrationTest tcTest = toConfig.GetTestByMoniker(this.moniker);
        tcTest.Enabled = this.enabled;
        base.ApplyToConfig(toConfig);
    }
  }

  class TestCompleteXMLSerializer
  {
    private const string rootTestElementName = "TestCompleteTest";

    private const string projectFileNameAttrib = "ProjectFileName";
    private const string clientAppNameAttrib = "ClientApplication";

    private const string configTestElementName = "Configuration";
    private const string configHashNameAttrib = "Hash";

    private const string configItemElementName = "Item";
    private const string configItemNameAttrib = "name";
    private const string configItemDescriptionAttrib = "description";
    private const string configItemEnabledAttrib = "enabled";
    private const string configItemMonikerAttrib = "moniker";

    private const string childrenElementName = "Children";

    #region Serializers

    /// <summary>
    /// The root TestCompleteTest element carries ProjectFileName and ClientApplication attributes
    /// and has a single Configuration child with a Hash attribute. That child holds a Children
    /// element with one Item per top-level test, and each Item nests its own Children element.
    /// </summary>
    private static void SerializeTestData(XmlDocument document, TestCompleteTest tcTest)
    {
      XmlElement rootElement = document.CreateElement(rootTestElementName);

      XmlAttribute projectFileNameAttribute = document.CreateAttribute(projectFileNameAttrib);
      projectFileNameAttribute.Value = tcTest.TestCompleteProjectFile;
      rootElement.Attributes.Append(projectFileNameAttribute);

      XmlAttribute clientAppNameAttribute = document.CreateAttribute(clientAppNameAttrib);
      clientAppNameAttribute.Value = tcTest.ClientApp.ToString();
      rootElement.Attributes.Append(clientAppNameAttribute);

      
      XmlElement configElement = document.CreateElement(configTestElementName);

      XmlAttribute hashAttribute = document.CreateAttribute(configHashNameAttrib);
      hashAttribute.Value = tcTest.Configuration.ConfigHash;
      configElement.Attributes.Append(hashAttribute);

      SerializeTestContainer(configElement, tcTest.Configuration);
      rootElement.AppendChild(configElement);

      document.AppendChild(rootElement);
    }

    private static void SerializeTestConfigurationItem(XmlElement toElement, TestsConfigurationItem configItem)
    {
      XmlDocument ownerDocument = toElement.OwnerDocument;
      XmlElement element = ownerDocument.CreateElement(configItemElementName);

      XmlAttribute nameAttribute = ownerDocument.CreateAttribute(configItemNameAttrib);
      nameAttribute.Value = configItem.Name;
      element.Attributes.Append(nameAttribute);

      XmlAttribute descriptionAttribute = ownerDocument.CreateAttribute(configItemDescriptionAttrib);
      descriptionAttribute.Value = configItem.Description;
      element.Attributes.Append(descriptionAttribute);

      XmlAttribute monikerAttribute = ownerDocument.CreateAttribute(configItemMonikerAttrib);
      monikerAttribute.Value = configItem.Moniker;
      element.Attributes.Append(monikerAttribute);

      XmlAttribute enabledAttribute = ownerDocument.CreateAttribute(configItemEnabledAttrib);
      // bool.ToString writes True or False, which bool.TryParse reads back when loading.
      enabledAttribute.Value = configItem.Enabled.ToString();
      element.Attributes.Append(enabledAttribute);

      SerializeTestContainer(element, configItem);

      toElement.AppendChild(element);
    }

    /// <summary>
    /// A Children element is written for every container, even an empty one, because
    /// DeserializeTestContainer looks only at the first child node of an element.
    /// </summary>
    private static void SerializeTestContainer(XmlElement toElement, TestContainer container)
    {      
      XmlElement element = toElement.OwnerDocument.CreateElement(childrenElementName);
      for (int i = 0; i < container.TestsCount; i++)
        SerializeTestConfigurationItem(element, container[i]);
      toElement.AppendChild(element);
    }

    #endregion
    
    #region Deserializators

    private static void DeserializeTestContainer(XmlNode fromNode, TestContainer toContainer)
    {
      // Only the first child node is examined; when it is not a Children element, the container
      // stays empty.
      XmlNode childrenTest = fromNode.ChildNodes[0];
      if (childrenTest.Name == childrenElementName)
      {
        foreach (XmlNode node in childrenTest.ChildNodes)
        {
          TestsConfigurationItem item = DeserializeTestConfigurationItem(node);
          if(item!=null)
            toContainer.AddTest(item);
        }
      }
    }

    private static TestsConfigurationItem DeserializeTestConfigurationItem(XmlNode fromNode)
    {
      TestsConfigurationItem item = new TestsConfigurationItem();
      XmlAttribute attrib = null;

      attrib = (XmlAttribute)fromNode.Attributes.GetNamedItem(configItemNameAttrib);
      if (attrib != null)
        item.Name = attrib.Value;

      attrib = (XmlAttribute)fromNode.Attributes.GetNamedItem(configItemDescriptionAttrib);
      if (attrib != null)
        item.Description = attrib.Value;

      attrib = (XmlAttribute)fromNode.Attributes.GetNamedItem(configItemMonikerAttrib);
      if (attrib != null)
        item.Moniker = attrib.Value;


      attrib = (XmlAttribute)fromNode.Attributes.GetNamedItem(configItemEnabledAttrib);
      if (attrib != null)
      {
        bool enabled = false;
        // An unparsable value leaves enabled false.
        bool.TryParse(attrib.Value, out enabled);
        item.Enabled = enabled;
      }

      DeserializeTestContainer(fromNode, item);

      return item;
    }

    private static TestCompleteTest DeserializeTestData(XmlDocument document)
    {
      TestCompleteTest tcTest = new TestCompleteTest();

      if (document.HasChildNodes)
      {
        // With Loading set, the TestCompleteProjectFile setter stores the path directly instead of
        // calling UpdateConfig. Loading therefore needs neither the project file nor a connection
        // to the tool, and the finally block clears the flag even when parsing throws.
        tcTest.Loading = true;
        try
        {
          XmlAttribute attrib = null;

          // The root element, also where a file starts with an XML declaration.
          XmlNode rootNode = document.DocumentElement;
          // A root with any other name leaves the default test: an empty project file, the default
          // client application and an empty configuration with an empty hash.
          if (rootNode.Name == rootTestElementName)
          {

            attrib = (XmlAttribute)rootNode.Attributes.GetNamedItem(projectFileNameAttrib);
            if (attrib != null)
              tcTest.TestCompleteProjectFile = attrib.Value;


            // Enum.Parse throws for a name that is not a TCClientApp member, so such a file does
            // not load.
            attrib = (XmlAttribute)rootNode.Attributes.GetNamedItem(clientAppNameAttrib);
            if (attrib != null)
                tcTest.ClientApp = (TCClientApp)Enum.Parse(typeof(TCClientApp), attrib.Value);
            
            // The Configuration element has to be the first child of the root, which is where
            // SerializeTestData writes it.
            XmlNode configNode = rootNode.ChildNodes[0];
            if (configNode.Name == configTestElementName)
            {
              attrib = (XmlAttribute)configNode.Attributes.GetNamedItem(configHashNameAttrib);
              if (attrib != null)
                tcTest.Configuration.ConfigHash = attrib.Value;

              DeserializeTestContainer(configNode, tcTest.Configuration);
            }
          }
        }
        finally
        {
          tcTest.Loading = false;
        }
      }
      return tcTest;
    }

    #endregion

    /// <summary>
    /// Builds a fresh document and overwrites the file at location.
    /// </summary>
    public static void SerializeTest(TestCompleteTest tcTest, string location)
    {
      XmlDocument document = new XmlDocument();

      SerializeTestData(document, tcTest);
      document.Save(location);
    }

    public static TestCompleteTest DeserializeTest(string location)
    {
      XmlDocument document = new XmlDocument();
      // With no XmlResolver, external resources referenced by the file are not fetched while
      // loading.
      document.XmlResolver = null;
      // Load errors are swallowed, so DeserializeTestData works on whatever the document holds; an
      // empty document gives a default test.
      try
      {
        document.Load(location);
      }
      catch
      {
      }

      return DeserializeTestData(document);
    }
  }
}
