/*
 * Builds a node tree over a live WPF element tree. It decides which DependencyObjects become
 * nodes, finds each node's parent and ordered children, and derives names, captions, text, sibling
 * indexes and naming schemas for them. Elements inside a control template are folded into the
 * control that owns the template, using TemplatedParent, the built-in positive and negative
 * correction rules, and user criteria. The optional TCTreeRule list set by Initialize hides more
 * types and splices their children upward. Many WPF reads go through wrappers that call directly
 * on the owning thread or marshal through WPFInvoker at _dispatcherPriority, and per-type rule
 * verdicts are cached in three dictionaries.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Interop;
using System.Windows.Threading;

namespace FensaRex.TestComplete8.Hook
{
  
  /// <summary>
  /// Keeps the rule caches, the user criteria and the detected types as instance state. Initialize
  /// must run before any query so that _treeRules and the AssemblyLoad handler are in place.
  /// Nothing in this class ever clears the caches.
  /// </summary>
  internal class WPFServices_Internal
  {
    /// <summary>
    /// Becomes true once any loaded assembly defines System.Xml.XmlAttribute, and stays true. The
    /// XML fallback for captions and object text is attempted only while this is true.
    /// </summary>
    private bool _areXmlTypesLoaded = false;
    
    /// <summary>
    /// This rules modify delphi visual tree rules.
    /// </summary>
    TCTreeRule[] _treeRules;

    // Context

    private Dictionary<Type, bool> _negativeRulesTypesMap = new Dictionary<Type, bool>( 512 );
    /// <summary>
    /// Both this map and _negativeRulesTypesMap are keyed by the element's exact runtime type. They
    /// store whether any rule's object type fitted that type. A cached false lets the rule loops be
    /// skipped entirely on later calls.
    /// </summary>
    private Dictionary<Type, bool> _positiveRulesTypesMap = new Dictionary<Type, bool>( 512 );
    /// <summary>
    /// Caches the CanObjectBeTCNode verdict per exact runtime type. The 512 passed to each map is
    /// only the initial capacity, not a limit.
    /// </summary>
    private Dictionary<Type, bool> _allowedTypesMap = new Dictionary<Type, bool>( 512 );

    /// <summary>
    /// A non-public Panel field read by reflection. PushRealVisualChildren reorders an items-host
    /// panel only while this field holds a non-null value.
    /// </summary>
    private FieldInfo _panelDangerousField = 
      typeof( Panel ).GetField( "_itemContainerGenerator", BindingFlags.Instance | BindingFlags.NonPublic );

    #region Loading PB types

    /// <summary>
    /// PBTypes is a struct stored in this field. Check is always called directly on the field, so
    /// the types it finds and its _loaded flag stay in the field. Calling Check on a local copy
    /// would lose them.
    /// </summary>
    private PBTypes _pbTypes = new PBTypes();

    /// <summary>
    /// Resolves six control types by full name, and AreLoaded reports whether all six were found.
    /// Callers test AreLoaded before using any Type field, because a partial run can leave some
    /// fields set and others null.
    /// </summary>
    private struct PBTypes
    {
      /// <summary>
      /// Check never resolves this type. It is used only as a type-name criterion added to
      /// _compositeControls through AddCompositeControl.
      /// </summary>
      public const string RichTextBoxTypeName = "Sybase.PowerBuilder.WPF.Controls.RichTextEdit";
      public Type RadioButtonType;
      public Type CommandButtonType;
      public Type ListViewItemType;
      public Type TreeViewItemType;
      public Type StaticTextType;
      public Type TabPageType;

      private bool _loaded;

      public bool AreLoaded
      {
        get { return _loaded; }
      }

      /// <summary>
      /// Returns at the first type that is still missing, so _loaded stays false and a later call
      /// repeats every lookup from the start. Once all six types are found, later calls return
      /// immediately and never search again.
      /// </summary>
      public void Check()
      {
        if( _loaded )
          return;

        RadioButtonType = FindType( "Sybase.PowerBuilder.WPF.Controls.RadioButton" );
        if( RadioButtonType == null )
          return;

        CommandButtonType = FindType( "Sybase.PowerBuilder.WPF.Controls.CommandButton" );
        if( CommandButtonType == null )
          return;
          
        ListViewItemType = FindType( "Sybase.PowerBuilder.WPF.Controls.ListViewItem" );
        if( ListViewItemType == null )
          return;

        TreeViewItemType = FindType( "Sybase.PowerBuilder.WPF.Controls.TreeViewItem" );
        if( TreeViewItemType == null )
          return;

        StaticTextType = FindType( "Sybase.PowerBuilder.WPF.Controls.StaticText" );
        if( StaticTextType == null )
          return;

        TabPageType = FindType( "Sybase.PowerBuilder.WPF.Controls.TabPage" );
        if( TabPageType == null )
          return;

        // Reached only after all six lookups have returned non-null types.
        _loaded = true;
      }
    }

    #endregion Loading PB types

    #region Pushing rules for DependencyProperty.Main

    /// <summary>
    /// RulesOfTheTemplateTreeCorrection - rules for the corrections of visual-templates tree
    /// </summary>
    private static TCTreeCorrectionPositiveRule[] _TCTreeCorrectionPositiveRules = new TCTreeCorrectionPositiveRule[] { 
      #region FlowDocumentReaderRules
      new TCTreeCorrectionPositiveRule( typeof( RepeatButton ), 
        typeof( System.Windows.Controls.FlowDocumentPageViewer ), 
        null, null ),      

      new TCTreeCorrectionPositiveRule( typeof( RepeatButton ), 
        typeof( System.Windows.Controls.FlowDocumentReader ), 
        null, null ),      

      new TCTreeCorrectionPositiveRule( typeof( RepeatButton ), 
        typeof( System.Windows.Controls.FlowDocumentScrollViewer ), 
        null, null ),      

      new TCTreeCorrectionPositiveRule( typeof( Slider ), 
        typeof( System.Windows.Controls.FlowDocumentPageViewer ), 
        null, null ),      

      new TCTreeCorrectionPositiveRule( typeof( Slider ), 
        typeof( System.Windows.Controls.FlowDocumentReader ), 
        null, null ),      

      new TCTreeCorrectionPositiveRule( typeof( Slider ), 
        typeof( System.Windows.Controls.FlowDocumentScrollViewer ), 
        null, null ),      

      new TCTreeCorrectionPositiveRule( typeof( System.Windows.Controls.Primitives.ToggleButton ), 
        typeof( System.Windows.Controls.FlowDocumentReader ), 
        null, null ),      

      new TCTreeCorrectionPositiveRule( typeof( System.Windows.Controls.ToolBar ), 
        null, typeof( System.Windows.Controls.DocumentViewer ), 
        null ),      

      new TCTreeCorrectionPositiveRule( typeof( System.Windows.Controls.Button ), 
        null, typeof( System.Windows.Controls.DocumentViewer ), 
        null ),      
      #endregion FlowDocumentReaderRules

      
      #region StickyNoteControl

      new TCTreeCorrectionPositiveRule( typeof( System.Windows.Controls.Menu ), null, typeof(System.Windows.Controls.StickyNoteControl), null ),

      new TCTreeCorrectionPositiveRule( null, null, typeof(System.Windows.Controls.StickyNoteControl), "PART_CloseButton" ),

      new TCTreeCorrectionPositiveRule( null, null, typeof(System.Windows.Controls.StickyNoteControl), "PART_TitleThumb" ),

      new TCTreeCorrectionPositiveRule( null, null, typeof(System.Windows.Controls.StickyNoteControl), "PART_ResizeBottomRightThumb" ),

      new TCTreeCorrectionPositiveRule( null, null, typeof(System.Windows.Controls.StickyNoteControl), "PART_ContentControl" ),

      new TCTreeCorrectionPositiveRule( typeof( System.Windows.Controls.MenuItem ), null, 
        typeof(System.Windows.Controls.StickyNoteControl), null ),

      #endregion StickyNoteControl
    };
    
    /// <summary>
    /// RulesOfTheTemplateTreeCorrection - rules for the corrections of visual-templates tree
    /// </summary>
    private static TCTreeCorrectionNegativeRule[] _TCTreeCorrectionNegativeRules = new TCTreeCorrectionNegativeRule[] { 
      new TCTreeCorrectionNegativeRule( typeof( RepeatButton ), typeof( Track ) ),
      new TCTreeCorrectionNegativeRule( typeof( Thumb ), typeof( Track ) ),
      new TCTreeCorrectionNegativeRule( "MS.Internal.Documents.FlowDocumentView", null ),
      new TCTreeCorrectionNegativeRule( "System.Windows.Controls.TextBoxView", null ),
      new TCTreeCorrectionNegativeRule( "MS.Internal.Annotations.Component.AnnotationAdorner", null ),
      new TCTreeCorrectionNegativeRule( typeof( TextBlock ), typeof( AccessText ) )

    };

    #endregion Pushing rules for DependencyProperty.Main

    /// <summary>
    /// Installs the filter used by CanObjectBeTCNode, then hooks assembly loading and runs type
    /// detection once for the assemblies already loaded.
    /// </summary>
    public void Initialize( bool simplifiedTree )
    {
      if( simplifiedTree )
      {
        // Order matters: CanObjectBeTCNode uses the first rule whose IsAppropriateType accepts a
        // type. The two string-named types are included before the Panel, Decorator, AdornerLayer
        // and presenter exclusions. FrameworkElement and Hyperlink come last as the include for
        // whatever the earlier rules did not decide.
        _treeRules = new TCTreeRule[] {
          new TCTreeRule( "DevExpress.Xpf.Bars.BarManager", true ),
          new TCTreeRule( "DevExpress.Wpf.Bars.BarManager", true ),
          new TCTreeRule( typeof( Panel ), false ),
          new TCTreeRule( typeof( Decorator ), false ),
          new TCTreeRule( typeof( System.Windows.Documents.AdornerLayer ), false ),
          new TCTreeRule( typeof( ContentPresenter ), false ),
          new TCTreeRule( typeof( ItemsPresenter ), false ),
          new TCTreeRule( typeof( System.Windows.Controls.Primitives.GridViewRowPresenterBase ), false ),
          new TCTreeRule( typeof( FrameworkElement ), true ),
          new TCTreeRule( typeof( System.Windows.Documents.Hyperlink ), true ),
        };
      }
      else
      {
        // With no rules, CanObjectBeTCNode accepts every object, so the node tree equals the raw
        // tree and GetChildren splices nothing.
        _treeRules = null;
      }

      // The handler repeats the XML and PBTypes detection, because those assemblies may load after
      // Initialize has run.
      AppDomain.CurrentDomain.AssemblyLoad += new AssemblyLoadEventHandler(CurrentDomain_AssemblyLoad);
      
      // Covers assemblies that were already loaded before the handler was attached, since the
      // handler fires only for later loads.
      if( !_areXmlTypesLoaded && FindType( "System.Xml.XmlAttribute" ) != null )
      {
        _areXmlTypesLoaded = true;
      }

      // Once all PBTypes are present, their rich text control type is added as a composite-control
      // criterion. Its template parts are then lifted out like any user-chosen control.
      _pbTypes.Check();
      if( _pbTypes.AreLoaded )
      {
        AddCompositeControl( PBTypes.RichTextBoxTypeName );
      }
    }
    
    #region UserRulesManipulations
    /// <summary>
    /// One row of user criteria. typeName matches the control's short or full type name and name
    /// matches FrameworkElement.Name. A null field matches anything, but IsAppropriateToCriteria
    /// ignores a row whose two fields are both null.
    /// </summary>
    struct TemplateShowingCriterion
    {
      public string name;
      public string typeName;
    }

    /// <summary>
    /// Criteria matched against the templated parent of a template part itself.
    /// </summary>
    TemplateShowingCriterion[] _compositeControls;
    /// <summary>
    /// Criteria matched against the ItemsControl that owns the templated parent as an item
    /// container.
    /// </summary>
    TemplateShowingCriterion[] _compositeItemsControls;

    /// <summary>
    /// Expects a two-dimensional string array with the type name in column 0 and the element name
    /// in column 1. Any other value, or an array with zero rows, clears the criteria. For example,
    /// {{"Button", ""}} becomes typeName "Button" with a null name, so parts of any Button's
    /// template are lifted out.
    /// </summary>
    public void SetShownTemplatesOption( object value )
    {
      string[,] array = value as string[,];
      if( array == null )
      {
        _compositeControls = null;
      }
      else
      {
        // A non-empty array needs at least two columns. Columns beyond the second are ignored.
        if( array.GetLength( 0 ) == 0 )
        {
          _compositeControls = null;
        }
        else
        {
          _compositeControls = new TemplateShowingCriterion[array.GetLength( 0 )];
          for( int i=0; i < array.GetLength( 0 ); i++ )
          {
            // An empty cell becomes null, which IsAppropriateToCriteria treats as a wildcard.
            if( array[i,0] == "" )
              _compositeControls[i].typeName = null;
            else
              _compositeControls[i].typeName = array[i,0];

            if( array[i,1] == "" )
              _compositeControls[i].name = null;
            else
              _compositeControls[i].name = array[i,1];
          }
        }
      }

      // Assigning a new array above dropped the rich text criterion added earlier, so it is
      // appended again while PBTypes are loaded.
      if( _pbTypes.AreLoaded )
      {
        AddCompositeControl( PBTypes.RichTextBoxTypeName );
      }
    }
    
    /// <summary>
    /// Same row format and empty-cell handling as SetShownTemplatesOption. No built-in criterion is
    /// re-appended to this array.
    /// </summary>
    public void SetShownItemsTemplatesOption( object value )
    {
      string[,] array = value as string[,];
      if( array == null )
      {
        _compositeItemsControls = null;
      }
      else
      {
        if( array.GetLength( 0 ) == 0 )
        {
          _compositeItemsControls = null;
        }
        else
        {
          // One criterion per row, with column 0 as the type name and column 1 as the element
          // name.
          _compositeItemsControls = new TemplateShowingCriterion[array.GetLength( 0 )];
          for( int i=0; i < array.GetLength( 0 ); i++ )
          {
            if( array[i,0] == "" )
              _compositeItemsControls[i].typeName = null;
            else
              _compositeItemsControls[i].typeName = array[i,0];

            if( array[i,1] == "" )
              _compositeItemsControls[i].name = null;
            else
              _compositeItemsControls[i].name = array[i,1];
          }
        }
      }
    }
    
    /// <summary>
    /// Appends a type-name-only criterion by building an array one element longer and copying the
    /// old rows into it. A null array becomes a one-row array.
    /// </summary>
    private void AddCompositeControl( string typeName )
    {
      TemplateShowingCriterion[] newArray;
      if( _compositeControls == null )
      {
        newArray = new TemplateShowingCriterion[1];
      }
      else
      {
        newArray = new TemplateShowingCriterion[_compositeControls.Length + 1];
        _compositeControls.CopyTo( newArray, 0 );
      }

      // The new row's name stays null, so it matches controls of this type whatever their Name.
      newArray[newArray.Length - 1] = new TemplateShowingCriterion();
      newArray[newArray.Length - 1].typeName = typeName;
      _compositeControls = newArray;
    }
    #endregion UserRulesManipulations

    /// <summary>
    /// Runs for every assembly load in the domain. Each detection is skipped once it has succeeded,
    /// so later loads only pay for the remaining checks.
    /// </summary>
    protected void CurrentDomain_AssemblyLoad(object sender, AssemblyLoadEventArgs args)
    {
      if( !_areXmlTypesLoaded && FindType( "System.Xml.XmlAttribute" ) != null )
      {
        _areXmlTypesLoaded = true;
      }

      // The rich text criterion is appended only on the load that first completes PBTypes, so it
      // is not added twice from this handler.
      if( !_pbTypes.AreLoaded )
      {
        _pbTypes.Check();
        if( _pbTypes.AreLoaded )
        {
          AddCompositeControl( PBTypes.RichTextBoxTypeName );
        }
      }

      // Verdicts already stored in _allowedTypesMap are not reset here, so a type judged before
      // this load keeps its earlier verdict.
      if( _treeRules != null )
        for( int i=0; i < _treeRules.Length; i++ )
        {
          _treeRules[i].CheckType();
        }
    }
    
    /// <summary>
    /// Searches the assemblies in the order GetAssemblies returns them and takes the first one that
    /// defines the name. It returns null when none does, because throwOnError is false.
    /// </summary>
    internal static Type FindType( string typeName )
    {
      Type type = null;
      Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
      foreach( Assembly assembly in assemblies )
      {
        type = assembly.GetType( typeName, false );
        if( type != null )
          break; // foreach
      }
      return type;
    }

    /// <summary>
    /// Only FrameworkElement, HwndSource and FrameworkContentElement instances can become nodes. A
    /// null argument gives false, because an is-test on null is false.
    /// </summary>
    public bool CanHookObjectBeCreated( object obj )
    {
      if( obj is FrameworkElement )
        return true;

      if( obj is System.Windows.Interop.HwndSource )
        return true;

      if( obj is FrameworkContentElement )
        return true;

      return false;
    }

    /// <summary>
    /// Returns true for everything when no tree rules are set. Otherwise the first rule whose
    /// IsAppropriateType accepts the exact runtime type supplies the verdict, and a type no rule
    /// accepts is excluded. The verdict is computed once per type and then read from
    /// _allowedTypesMap.
    /// </summary>
    protected bool CanObjectBeTCNode( DependencyObject obj )
    {
      if( _treeRules == null )
        return true;

      Type type = obj.GetType();

      bool allow;
      if( !_allowedTypesMap.TryGetValue( type, out allow ) )
      {
        allow = false;
        for( int i=0; i < _treeRules.Length; i++ )
        {
          if( _treeRules[i].IsAppropriateType( type ) )
          {
            allow = _treeRules[i]._include;
            break;
          }
        }
        _allowedTypesMap[type] = allow;
      }
      
      return allow;
    }

    /// <summary>
    /// Climbs raw parents until it reaches an object the tree rules allow. If the chain ends first,
    /// an excluded visual root is still returned so a window always has a node, and anything else
    /// gives null.
    /// </summary>
    protected DependencyObject RawTCNodeToTCNode( DependencyObject tcNode )
    {
      DependencyObject obj = tcNode;
      while( !CanObjectBeTCNode( obj ) )
      {
        DependencyObject parent = GetRawParent( obj );
        if( parent == null )
        {
          if( obj is Visual )
          {
            if( IsVisualRoot( (Visual)obj ) )
              return obj;
          }

          return null;
        }

        obj = parent;
      }
      return obj;
    }
    
    /// <summary>
    /// For a visual, collects the flattened visual children, removes those claimed by a non-visual
    /// node, then appends non-visual logical children such as content elements. For a non-visual,
    /// only logical children are used.
    /// </summary>
    protected List<DependencyObject> GetRawChildren( DependencyObject dependencyObject, bool improvedOrder )
    {
      List<DependencyObject> children = new List<DependencyObject>( 16 );
      
      Visual visual = dependencyObject as Visual;
      if( visual != null )
      {
        PushRealVisualChildren( visual, children, improvedOrder );

        // A visual child whose logical parent is another non-visual raw node, such as a content
        // element, is removed here, so it is listed once under that element and not twice.
        for( int i=0; i < children.Count; i++ )
        {
          DependencyObject child = children[i];
          DependencyObject parent = System.Windows.LogicalTreeHelper.GetParent( child );
          if( parent != null && 
            parent != dependencyObject && 
            !(parent is Visual) && 
            IsRawTCTreeNode( parent ) )
          {
            // Decrementing i keeps the loop on the element that shifted into the freed slot.
            children.RemoveAt( i );
            i--;
          }
        }

        PushNonVisualChildren( visual, children );
      }
      else
      {
        PushLogicalChildren( dependencyObject, children );
      }
      
      return children;
    }
    
    /// <summary>
    /// Replaces every child the tree rules exclude with that child's own raw children, in place,
    /// and rechecks the same slot without advancing. Nested excluded levels therefore dissolve
    /// until only allowed nodes remain. For example, [A, P, B] with P excluded and raw children [C,
    /// D] becomes [A, C, D, B]. An excluded child with no raw children simply disappears.
    /// </summary>
    public DependencyObject[] GetChildren( DependencyObject dependencyObject, bool improvedOrder )
    {
      List<DependencyObject> result = GetRawChildren( dependencyObject, improvedOrder );

      int index = 0;
      List<DependencyObject> itemChildren;
      while( index < result.Count )
      {
        if( CanObjectBeTCNode( result[index] ) )
        {
          index++;
          continue;
        }
        
        itemChildren = GetRawChildren( result[index], improvedOrder );

        result.RemoveAt( index );
        result.InsertRange( index, itemChildren );
      }
      
      DependencyObject[] array = new DependencyObject[result.Count];
      result.CopyTo( array );
      return array;
    }
    
    /// <summary>
    /// For a visual, the visual parent is mapped upward to the nearest hookable element that is not
    /// a template part. That result is then overridden by the logical parent when the logical
    /// parent is a non-visual raw node, such as a content element hosting the visual. For a
    /// non-visual, the logical parent is taken as it is.
    /// </summary>
    protected DependencyObject GetRawParent( DependencyObject dependencyObject )
    {
      bool improvedOrder = true;
      #region Hander
      if( improvedOrder )
      {
        DependencyObject parent = null;
        Visual visual = dependencyObject as Visual;
        
        if( visual != null )
        {
          // A parent that is not a Visual, such as a Visual3D, fails the cast and leaves the
          // parent null.
          Visual visualParent = VisualTreeHelper.GetParent( visual ) as Visual;
          if( visualParent != null )
          {
            parent = VisualToRawTCNode( visualParent );

            DependencyObject logicalParent = System.Windows.LogicalTreeHelper.GetParent( visual );

            if( logicalParent != null && !(logicalParent is Visual) )
            {
              bool isTreeNode = IsRawTCTreeNode( logicalParent );
              if( isTreeNode )
                parent = logicalParent;
            }
          }
        }
        else
        {
          parent = LogicalTreeHelper_GetParent( dependencyObject );
        }

        return parent;
      }
      #endregion Hander

      return null;
    }
    
    /// <summary>
    /// GetRawParent followed by RawTCNodeToTCNode, so the result skips any ancestors the tree rules
    /// exclude.
    /// </summary>
    public DependencyObject GetParent( DependencyObject dependencyObject )
    {
      DependencyObject rawParent = GetRawParent( dependencyObject );
      if( rawParent == null )
      {
        return null;
      }
      else
      {
        return RawTCNodeToTCNode( rawParent );
      }
    }

    /// <summary>
    /// Walks GetParent until it meets ancestorPretender or runs out. The object is never compared
    /// with itself. If ancestorPretender is null, the final null parent matches it, so the result
    /// is true.
    /// </summary>
    public bool AreDescendantAndAncestor( 
      DependencyObject descendantPretender, DependencyObject ancestorPretender )
    {
      bool result = false;
      DependencyObject parent = descendantPretender;
      do
      {
        parent = GetParent( parent );
        if( object.ReferenceEquals( parent, ancestorPretender ) )
        {
          result = true;
          break;
        }
      } while( parent != null );
      return result;
    }

    /// <summary>
    /// A visual counts as a root when it is attached to a presentation source and has no visual
    /// parent.
    /// </summary>
    public bool IsVisualRoot( Visual visual )
    {
      PresentationSource source = PresentationSource_FromVisual( visual );
      return source != null && VisualTreeHelper_GetParent( visual ) == null;
    }

    /// <summary>
    /// For a visual, returns the HWND of its HwndSource, or zero when it is detached or hosted by
    /// another kind of source. For a non-visual, recurses through node parents until it reaches a
    /// visual.
    /// </summary>
    public IntPtr GetParentWindow( DependencyObject obj )
    {
      Visual visual = obj as Visual;
      if( visual != null )
      {
        PresentationSource source = PresentationSource_FromVisual( visual );
        HwndSource hWndSource = source as HwndSource;
        if( hWndSource == null )
          return IntPtr.Zero;

        return hWndSource.Handle;
      }
      else
      {
        DependencyObject parent = GetParent( obj );
        if( parent == null )
          return IntPtr.Zero;

        return GetParentWindow( parent );
      }
    }

    public void GetTCNodeParents( 
      DependencyObject obj, out DependencyObject parent, out IntPtr parentWindow )
    {
      // Objects that are not nodes report no parent and a zero window, and no parent lookup is
      // attempted for them.
      if( IsTCTreeNode( obj ) )
      {
        parent = GetParent( obj );
        parentWindow = this.GetParentWindow( obj );
      }
      else
      {
        parent = null;
        parentWindow = IntPtr.Zero;
      }
    }

    /// <summary>
    /// Reads Name through GetPropertyValue so that the owning dispatcher handles the access. Other
    /// DependencyObjects have no name and give null.
    /// </summary>
    public string GetTCNodeName( DependencyObject obj )
    {
      if( obj is FrameworkElement || 
          obj is FrameworkContentElement )
      {
        return (string)GetPropertyValue( obj, "Name" );
      }
      else
      {
        return null;
      }
    }

    /// <summary>
    /// The order of the checks matters because the types overlap. Window and the PBTypes controls
    /// are checked before ContentControl, and Headered controls before ContentControl, so each uses
    /// Title, Text, Label or Header in place of Content.
    /// </summary>
    public string GetTCNodeCaption( DependencyObject obj )
    {
      if( obj is FrameworkElement )
      {
        if( obj is System.Windows.Controls.TextBlock )
        {
          return (string)GetPropertyValue( obj, "Text" );
        }
        if( obj is System.Windows.Window )
        {
          return (string)GetPropertyValue( obj, "Title" );
        }
        // The type fields are used only after AreLoaded confirms that none of them is null.
        if( _pbTypes.AreLoaded )
        {
          if( _pbTypes.RadioButtonType.IsInstanceOfType( obj ) ||
            _pbTypes.CommandButtonType.IsInstanceOfType( obj ) ||
            _pbTypes.StaticTextType.IsInstanceOfType( obj ) ||
            _pbTypes.TabPageType.IsInstanceOfType( obj ) )
          {
            return GetPropertyValue( obj, "Text" ) as string;
          }
          if( _pbTypes.ListViewItemType.IsInstanceOfType( obj ) ||
            _pbTypes.TreeViewItemType.IsInstanceOfType( obj ) )
          {
            return GetPropertyValue( obj, "Label" ) as string;
          }
        }
        if( obj is HeaderedContentControl || 
          obj is HeaderedItemsControl )
        {
          object headerValue = GetPropertyValue( obj, "Header" );
          string headerText;
          // When the header is not a string, TextBlock or AccessText, headerText stays null. The
          // XML fallback can fill it only when no template or template selector is set. In every
          // other case the method returns that null.
          if( !TryGetStringFromPropertyValue( headerValue, out headerText ) )
          {
            if( _areXmlTypesLoaded && 
              GetPropertyValue( obj, "HeaderTemplate" ) == null &&
              GetPropertyValue( obj, "HeaderTemplateSelector" ) == null &&
              !TryGetStringFromPropertyValueFromXmlSource( headerValue, out headerText ) )
            {
              return null;
            }
          }
          return headerText;
        }
        if( obj is ContentControl )
        {
          object contentValue = GetPropertyValue( obj, "Content" );
          string contentText;
          // Same rule as for the header: content that is not a string, TextBlock or AccessText
          // yields null unless it is an XML node shown without a template.
          if( !TryGetStringFromPropertyValue( contentValue, out contentText ) )
          {
            if( _areXmlTypesLoaded && 
              GetPropertyValue( obj, "ContentTemplate" ) == null &&
              GetPropertyValue( obj, "ContentTemplateSelector" ) == null &&
              !TryGetStringFromPropertyValueFromXmlSource( contentValue, out contentText ) )
            {
              return null;
            }
          }
          return contentText;
        }
        if( obj is System.Windows.Documents.Glyphs )
        {
          return (string)GetPropertyValue( obj, "UnicodeString" );
        }
        if( obj is AccessText )
        {
          return (string)GetPropertyValue( obj, "Text" );
        }
      }
      else if( obj is FrameworkContentElement )
      {
        if( obj is System.Windows.Documents.Run )
        {
          return (string)GetPropertyValue( obj, "Text" );
        }
      }

      return null;
    }

    /// <summary>
    /// A detached element reports false whatever its IsVisible value is.
    /// </summary>
    public bool IsTCNodeVisible( UIElement obj )
    {
      if( System.Windows.PresentationSource.FromVisual( obj ) == null )
        return false;

      return obj.IsVisible;
    }

    /// <summary>
    /// To macro recording
    /// </summary>
    public string GetObjectText( DependencyObject obj )
    {
      // A TextBlock whose logical children are none, or a single string, is read through Text. Any
      // other mix of inlines is read as the text range between ContentStart and ContentEnd, so
      // text inside nested inline elements is included.
      if( obj is System.Windows.Controls.TextBlock )
      {
        bool singleItem = false;
        // A null enumerator means no logical children, which counts as the single-item case.
        IEnumerator children = LogicalTreeHelper_GetChildren( obj );
        if (children == null)
        {
          singleItem = true;
        }
        else
        {
          // If the children collection changes during enumeration, the exception is swallowed.
          // singleItem then keeps its current value, false unless the first step found no
          // children, and the range text is used.
          try
          {
            if (LogicalChildrenIEnumerator_MoveNext(children, obj))
            {
              object o = LogicalChildrenIEnumerator_getCurrent(children, obj);
              if (o is string && !LogicalChildrenIEnumerator_MoveNext(children, obj))
              {
                singleItem = true;
              }
            }
            else
            {
              singleItem = true;
            }
          }
          catch (InvalidOperationException) { }
        }

        if( singleItem )
        {
          return (string)GetPropertyValue( obj, "Text" );
        }
        else
        {
          TextPointer contentStart =
            (TextPointer)GetPropertyValue( obj, "ContentStart" );
          TextPointer contentEnd =
            (TextPointer)GetPropertyValue( obj, "ContentEnd" );
          return new TextRange( contentStart, 
            contentEnd ).Text;
        }
      }
      // Unlike GetTCNodeCaption, Page is included here and the checks are not limited to
      // FrameworkElement. This lets content elements such as Run and other TextElements reach
      // their own branches.
      if( obj is System.Windows.Window ||
        obj is System.Windows.Controls.Page )
      {
        return (string)GetPropertyValue( obj, "Title" );
      }
      if( _pbTypes.AreLoaded )
      {
        if( _pbTypes.RadioButtonType.IsInstanceOfType( obj ) ||
          _pbTypes.CommandButtonType.IsInstanceOfType( obj ) ||
          _pbTypes.StaticTextType.IsInstanceOfType( obj ) ||
          _pbTypes.TabPageType.IsInstanceOfType( obj ) )
        {
          return GetPropertyValue( obj, "Text" ) as string;
        }
        if( _pbTypes.ListViewItemType.IsInstanceOfType( obj ) ||
          _pbTypes.TreeViewItemType.IsInstanceOfType( obj ) )
        {
          return GetPropertyValue( obj, "Label" ) as string;
        }
      }
      if( obj is HeaderedContentControl || 
        obj is HeaderedItemsControl )
      {
        object headerValue = GetPropertyValue( obj, "Header" );
        string headerText;
        // Uses TryGetStringFromPropertyValue2, which also unwraps Label, Decorator and
        // ContentPresenter values and accepts a custom ToString result.
        if( !TryGetStringFromPropertyValue2( headerValue, out headerText ) )
        {
          if( _areXmlTypesLoaded && 
            GetPropertyValue( obj, "HeaderTemplate" ) == null &&
            GetPropertyValue( obj, "HeaderTemplateSelector" ) == null &&
            !TryGetStringFromPropertyValueFromXmlSource( headerValue, out headerText ) )
          {
            return null;
          }
        }
        return headerText;
      }
      if( obj is ContentControl )
      {
        object contentValue = GetPropertyValue( obj, "Content" );
        string contentText;
        if( !TryGetStringFromPropertyValue2( contentValue, out contentText ) )
        {
          if( _areXmlTypesLoaded && 
            GetPropertyValue( obj, "ContentTemplate" ) == null &&
            GetPropertyValue( obj, "ContentTemplateSelector" ) == null &&
            !TryGetStringFromPropertyValueFromXmlSource( contentValue, out contentText ) )
          {
            return null;
          }
        }
        return contentText;
      }
      if( obj is System.Windows.Documents.Glyphs )
      {
        return (string)GetPropertyValue( obj, "UnicodeString" );
      }
      if( obj is AccessText )
      {
        return (string)GetPropertyValue( obj, "Text" );
      }
      if( obj is System.Windows.Documents.Run )
      {
        return (string)GetPropertyValue( obj, "Text" );
      }
      // Placed after the Run check because Run is itself a TextElement. Other text elements, such
      // as paragraphs, yield the text of their whole content range.
      if( obj is System.Windows.Documents.TextElement )
      {
        TextPointer contentStart =
          (TextPointer)GetPropertyValue( obj, "ContentStart" );
        TextPointer contentEnd =
          (TextPointer)GetPropertyValue( obj, "ContentEnd" );
        return new TextRange( contentStart, 
          contentEnd ).Text;
      }
      return null;
    }

    /// <summary>
    /// To object map
    /// </summary>
    public int GetTCNodeIndex( DependencyObject obj )
    {
      // Gives a 1-based position among node siblings that share the same short type name. Roots
      // get 1, objects without a parent get 0, and objects not found among the parent's children
      // also get 0. For example, among children [Button a, TextBox t, Button b], b gets 2.
      int index;

      Visual visual = obj as Visual;
      if( visual != null )
      {
        if( IsVisualRoot( visual ) )
        {
          return 1;
        }
      }

      // Only the short Name is compared, so types with the same name from different namespaces are
      // counted together.
      string typeName = obj.GetType().Name;
      
      DependencyObject parent = GetParent( obj );
      if( parent == null )
        return 0;
      
      // An item container of an ItemsControl parent takes its generator index plus one, but only
      // when the generator maps that index back to this same object.
      if( parent is System.Windows.Controls.ItemsControl )
      {
        ItemContainerGenerator generator =
          (ItemContainerGenerator)GetPropertyValue( parent, "ItemContainerGenerator" );
        if( generator != null )
        {
          index = generator.IndexFromContainer( obj );
          if( index >= 0 )
          {
            DependencyObject container = generator.ContainerFromIndex( index );
            if( object.ReferenceEquals( container, obj ) )
            {
              index++;
              return index;
            }
          }
        }
      }
      
      // Uses the unimproved child order here, whereas GetTCNodeIndex2 uses the improved order.
      DependencyObject[] children = GetChildren( parent, false );
      int result = 1;
      index = 0;
      for( int i=0; i < children.Length; i++ )
      {
        if( object.ReferenceEquals( children[i], obj ) )
        {
          index = result;
          break;
        }
        if( children[i].GetType().Name == typeName )
          result++;
      }
      return index;
    }

    /// <summary>
    /// To object map
    /// </summary>
    public int GetTCNodeIndex2( DependencyObject obj )
    {
      // Like GetTCNodeIndex, but item containers are numbered by their position in their
      // ItemsControl's Items. Each ItemsControl reserves a block of Items.Count slots in the
      // running index. For example, with children [Button x, item c0 at 0, item c3 at 3] of a
      // 5-item list, c0 raises index from 1 to 6, and c3 then gets 6 - 5 + 3 = 4.
      if( !IsTCTreeNode( obj ) )
      {
        return 0;
      }

      Visual visual = obj as Visual;
      if( visual != null )
      {
        if( IsVisualRoot( visual ) )
        {
          return 1;
        }
      }

      string typeName = obj.GetType().Name;
      
      DependencyObject parent = GetParent( obj );
      if( parent == null )
        return 0;
      
      // Uses the improved child order, which differs from GetTCNodeIndex.
      DependencyObject[] children = GetChildren( parent, true );

      System.Windows.Controls.ItemsControl lastStoreItemsControl = null;
      int index = 1;
      int result = 0;
      foreach( DependencyObject child in children )
      {
        System.Windows.Controls.ItemsControl itemsControl =
          System.Windows.Controls.ItemsControl.ItemsControlFromItemContainer( child );
        int indexFromItemsControl = -1;
        if( itemsControl != null )
        {
          ItemContainerGenerator generator =
            itemsControl.ItemContainerGenerator;
          if( generator != null )

          {
            indexFromItemsControl = generator.IndexFromContainer( child );
            if( indexFromItemsControl >= 0 )
            {
              DependencyObject container = generator.ContainerFromIndex( indexFromItemsControl );
              if( !object.ReferenceEquals( child, container ) )
              { // there isn't IContainer interface in WPF (!),
              // executing Container.IndexFromContainer after Object.Index is wrong
                indexFromItemsControl = -1;
              }
            }
          }
        }
        
        // Children that are not item containers, or whose generator mapping does not round-trip,
        // are counted one by one as in GetTCNodeIndex.
        if( indexFromItemsControl < 0 )
        {
          if( object.ReferenceEquals( child, obj ) )
          {
            result = index;
            break;
          }
          if( child.GetType().Name == typeName )
            index++;
        }
        else
        {
          if( object.ReferenceEquals( child, obj ) )
          {
            // If this ItemsControl's block has already been added, index sits past the block, so
            // Items.Count is subtracted to return to its start. Otherwise index still marks the
            // block's start.
            if( object.ReferenceEquals( itemsControl, lastStoreItemsControl ) )
            {
              result = index - itemsControl.Items.Count + indexFromItemsControl;
              break;
            }
            else
            {
              result = index + indexFromItemsControl;
              break;
            }
          }
          // A block is reserved only the first time a same-named container of a given ItemsControl
          // is met. That ItemsControl is then remembered as lastStoreItemsControl.
          if( child.GetType().Name == typeName &&
            !object.ReferenceEquals( itemsControl, lastStoreItemsControl ) )
          {
            index += itemsControl.Items.Count;
            lastStoreItemsControl = itemsControl;
          }
        }
      }
      return result;
    }

    /// <summary>
    /// Compares the property only with siblings of the exact same runtime type, excluding the
    /// element itself. A null value matches another null, so two unset values count as duplicates.
    /// </summary>
    protected bool IsPropertyValueUnique( FrameworkElement fe, string propName )
    {
      object propValue = GetPropertyValue( fe, propName );

      DependencyObject parent = GetParent( fe );
      if( parent == null )
        return true;

      DependencyObject[] parentChildren = GetChildren( parent, false );

      foreach( DependencyObject child in parentChildren )
      {
        if( object.ReferenceEquals( child.GetType(), fe.GetType() ) &&
            !object.ReferenceEquals( child, fe ) )
        {
          object childValue = GetPropertyValue( child, propName );
          if( propValue == null )
          {
            if( childValue == null )
              return false;
          }
          else
          {
            if( propValue.Equals( childValue ) )
              return false;
          }
        }
      }
      return true;
    }

    /// <summary>
    /// A null search set counts as unique. Null entries and the pattern itself are skipped, and
    /// only objects of the pattern's exact type are compared.
    /// </summary>
    protected bool IsPropertyValueUnique( 
      DependencyObject pattern, string propName, IEnumerable<DependencyObject> searchObjects )
    {
      if( searchObjects == null )
        return true;

      object propValue = GetPropertyValue( pattern, propName );

      foreach( DependencyObject obj in searchObjects )
      {
        if( obj != null && 
            object.ReferenceEquals( obj.GetType(), pattern.GetType() ) &&
            !object.ReferenceEquals( obj, pattern ) )
        {
          object childValue = GetPropertyValue( obj, propName );
          if( propValue == null )
          {
            if( childValue == null )
              return false;
          }
          else
          {
            if( propValue.Equals( childValue ) )
              return false;
          }
        }
      }
      return true;
    }

    /// <summary>
    /// Null and empty text are treated as equal, so a pattern with "" and a sibling with null text
    /// are duplicates. Non-empty text is compared with ordinal string equality.
    /// </summary>
    protected bool IsObjectTextUnique( 
      DependencyObject pattern, IEnumerable<DependencyObject> searchObjects )
    {
      if( searchObjects == null )
        return true;

      string objText = GetObjectText( pattern );

      foreach( DependencyObject obj in searchObjects )
      {
        if( obj != null && 
            object.ReferenceEquals( obj.GetType(), pattern.GetType() ) &&
            !object.ReferenceEquals( obj, pattern ) )
        {
          string objText2 = GetObjectText( obj );
          if( string.IsNullOrEmpty( objText ) )
          {
            if( string.IsNullOrEmpty( objText2 ) )
              return false;
          }
          else
          {
            if( objText.Equals( objText2 ) )
              return false;
          }
        }
      }
      return true;
    }

    /// <summary>
    /// Returns the same-typed objects whose property value equals the pattern's, with null equal to
    /// null. The result is null, not an empty list, when nothing matches or searchObjects is null.
    /// </summary>
    protected List<DependencyObject> ChooseByPropertyValue( 
      DependencyObject pattern, string propName, IEnumerable<DependencyObject> searchObjects )
    {
      if( searchObjects == null )
        return null;

      List<DependencyObject> objects = null;

      object propValue = GetPropertyValue( pattern, propName );

      foreach( DependencyObject obj in searchObjects )
      {
        if( obj != null && 
            object.ReferenceEquals( obj.GetType(), pattern.GetType() ) &&
            !object.ReferenceEquals( obj, pattern ) )
        {
          object childValue = GetPropertyValue( obj, propName );
          if( propValue == null )
          {
            if( childValue == null )
            {
              if( objects == null )
                objects = new List<DependencyObject>();
              objects.Add( obj );
            }
          }
          else
          {
            if( propValue.Equals( childValue ) )
            {
              if( objects == null )
                objects = new List<DependencyObject>();
              objects.Add( obj );
            }
          }
        }
      }
      return objects;
    }

    /// <summary>
    /// Returns an array the same length as from, holding only the objects of the pattern's exact
    /// type. The pattern itself and every non-matching slot are left null, so consumers must skip
    /// null entries, as the IEnumerable-based checks do.
    /// </summary>
    protected DependencyObject[] ChooseByType( DependencyObject pattern, DependencyObject[] from )
    {
      if( from == null )
        return null;

      DependencyObject[] result = new DependencyObject[from.Length];

      Type type = pattern.GetType();

      for( int i = result.Length-1; i >= 0; i-- )
      {
        result[i] = null;
        DependencyObject fromObject = from[i];

        if( object.ReferenceEquals( type, fromObject.GetType() ) &&
            !object.ReferenceEquals( pattern, fromObject ) )
        {
          result[i] = fromObject;
        }
      }
      return result;
    }

    /// <summary>
    /// Chooses the first schema that makes the object distinguishable among its parent's node
    /// children. Roots get Index and parentless objects get NoSchema. Otherwise a unique, non-empty
    /// Name wins when allowNames is set, and the remaining cases fall to type-specific text or
    /// property checks that add _Index when the value is not unique.
    /// </summary>
    public NMSchema GetNMProperties( DependencyObject obj, bool allowNames )
    {
      Visual visual = obj as Visual;
      if( visual != null )
      {
        if( IsVisualRoot( visual ) )
        {
          return NMSchema.Index;
        }
      }

      DependencyObject parent = GetParent( obj );
      if( parent == null )
        return NMSchema.NoSchema;

      DependencyObject[] parentChildren = GetChildren( parent, false );

      string nameValue = (string)GetPropertyValue( obj, "Name" );
      // Name uniqueness is checked against all of the parent's children, though
      // IsPropertyValueUnique compares only those of the same exact type.
      if( allowNames && 
          !string.IsNullOrEmpty( nameValue ) && 
          IsPropertyValueUnique( obj, "Name", parentChildren ) )
      {
        return NMSchema.Name;
      }

      DependencyObject[] sameTypeSiblings = ChooseByType( obj, parentChildren );

      if( obj is TextBlock ||
          obj is System.Windows.Documents.TextElement )
      {
        if( IsObjectTextUnique( obj, sameTypeSiblings ) )
          return NMSchema.Type_Text;
        else
          return NMSchema.Type_Text_Index;
      }
      if( obj is AccessText )
      {
        if( IsPropertyValueUnique( obj, "Text", sameTypeSiblings ) )
          return NMSchema.Type_NativeText;
        else
          return NMSchema.Type_NativeText_Index;
      }
      if( obj is System.Windows.Documents.Glyphs )
      {
        if( IsPropertyValueUnique( obj, "UnicodeString", sameTypeSiblings ) )
          return NMSchema.Type_UnicodeString;
        else
          return NMSchema.Type_UnicodeString_Index;
      }
      // Placed before the ContentControl check because RadioButton derives from it. Text needs to
      // be unique only among same-type siblings sharing its GroupName. If none shares it, the null
      // list counts as unique.
      if( obj is System.Windows.Controls.RadioButton )
      {
        List<DependencyObject> objectsInGroup = 
          ChooseByPropertyValue( obj, "GroupName", sameTypeSiblings );
        if( IsObjectTextUnique( obj, objectsInGroup ) )
          return NMSchema.Type_GroupName_Text;
        else
          return NMSchema.Type_GroupName_Text_Index;
      }
      if( obj is HeaderedContentControl ||
          obj is HeaderedItemsControl ||
          obj is ContentControl )
      {
        if( IsObjectTextUnique( obj, sameTypeSiblings ) )
          return NMSchema.Type_Text;
        else
          return NMSchema.Type_Text_Index;
      }
      // An ItemsControl is distinguished by DisplayMemberPath only when that path is non-empty and
      // no same-type sibling has the same path. Otherwise only the index identifies it.
      if( obj is System.Windows.Controls.ItemsControl )
      {
        string displayValue = (string)GetPropertyValue( obj, "DisplayMemberPath" );
        if( !string.IsNullOrEmpty( displayValue ) && 
          IsPropertyValueUnique( obj, "DisplayMemberPath", sameTypeSiblings ) )
        {
          return NMSchema.Type_DisplayMemberPath;
        }
        return NMSchema.Type_Index;
      }
      return NMSchema.Type_Index;
    }

    /// <summary>
    /// Converts flat x,y pairs in place from element coordinates to device pixels relative to the
    /// hosting window. It goes through the root visual, then the root's own transform or offset,
    /// then the composition target's device transform. A detached element gets NaN in every slot.
    /// With an odd length, the last value is left unchanged.
    /// </summary>
    public void ConvertControlToWindow( Visual visual, double[] points )
    {
      PresentationSource source = PresentationSource.FromVisual( visual );
      
      int count = points.Length / 2;
      if( source == null )
      {
        for( int i=points.Length-1; i >= 0; i-- )
          points[i] = double.NaN;
        return;
      }

      Visual root = (Visual)source.RootVisual;

      GeneralTransform transformToAncestor = visual.TransformToAncestor( root );
      
      Transform rootTransform = VisualTreeHelper.GetTransform( root );
      Vector rootOffset = VisualTreeHelper.GetOffset( root );

      CompositionTarget ct = source.CompositionTarget;
      Matrix matrixTransform = ct.TransformToDevice;

      for( int i=0; i < count; i++ )
      {
        Point point = new Point( points[i*2], points[i*2+1] );
        point = transformToAncestor.Transform( point );

        // When the root has no transform, only its offset is applied.
        if( rootTransform != null )
          point = rootTransform.Transform( point );
        else
          point = Vector.Add( rootOffset, point );

        point = matrixTransform.Transform( point );

        points[i*2] = point.X;
        points[i*2+1] = point.Y;
      }
    }

    /// <summary>
    /// Reports the actual size and the window handle. When a window exists, it also reports the
    /// four corners, ordered top-left, top-right, bottom-left, bottom-right, in device pixels. For
    /// example, a 100 by 30 element starts as {0,0, 100,0, 0,30, 100,30} before conversion. With no
    /// window, the vertex array stays null.
    /// </summary>
    public void GetControlLocationInfo( FrameworkElement fe, 
      out IntPtr window, out double[] vertexesInWindowCoordinates,
      out double actualWidth, out double actualHeight )
    {
      vertexesInWindowCoordinates = null;
      actualWidth = fe.ActualWidth;
      actualHeight = fe.ActualHeight;

      window = this.GetParentWindow( fe );

      if( window == IntPtr.Zero )
        return;

      vertexesInWindowCoordinates = 
        new double[] { 0, 0, actualWidth, 0, 0, actualHeight, actualWidth, actualHeight };

      ConvertControlToWindow( fe, vertexesInWindowCoordinates );
    }

    /// <summary>
    /// Accepts only a string, a TextBlock or an AccessText, reading the last two through Text. A
    /// null or any other value gives false with a null string.
    /// </summary>
    protected bool TryGetStringFromPropertyValue( 
      object value, out string stringValue )
    {
      stringValue = null;

      string str = value as string;
      if( str != null )
      {
        stringValue = str;
        return true;
      }

      TextBlock textBlockValue = value as TextBlock;
      if( textBlockValue != null )
      {
        stringValue = (string)GetPropertyValue( textBlockValue, "Text" );
        return true;
      }

      AccessText accessTextValue = value as AccessText;
      if( accessTextValue != null )
      {
        stringValue = (string)GetPropertyValue( accessTextValue, "Text" );
        return true;
      }
      return false;
    }

    /// <summary>
    /// Extends TryGetStringFromPropertyValue by recursing through Label content, Decorator child
    /// and ContentPresenter content. As a last resort it uses ToString.
    /// </summary>
    protected bool TryGetStringFromPropertyValue2( 
      object value, out string stringValue )
    {
      stringValue = null;

      if( value == null )
        return false;

      string str = value as string;
      if( str != null )
      {
        stringValue = str;
        return true;
      }

      TextBlock textBlockValue = value as TextBlock;
      if( textBlockValue != null )
      {
        stringValue = (string)GetPropertyValue( textBlockValue, "Text" );
        return true;
      }

      AccessText accessTextValue = value as AccessText;
      if( accessTextValue != null )
      {
        stringValue = (string)GetPropertyValue( accessTextValue, "Text" );
        return true;
      }

      Label labelValue = value as Label;
      if( labelValue != null )
      {
        object labelContentValue = GetPropertyValue( labelValue, "Content" );
        if( labelContentValue == null )
          return false;

        return TryGetStringFromPropertyValue2( labelContentValue, out stringValue );
      }

      Decorator decoratorValue = value as Decorator;
      if( decoratorValue != null )
      {
        object decoratorChildValue = GetPropertyValue( decoratorValue, "Child" );
        if( decoratorChildValue == null )
          return false;

        return TryGetStringFromPropertyValue2( decoratorChildValue, out stringValue );
      }

      ContentPresenter contentPresenterValue = 
        value as ContentPresenter;
      if( contentPresenterValue != null )
      {
        object contentPresenterContentValue 
          = GetPropertyValue( contentPresenterValue, "Content" );
        if( contentPresenterContentValue == null )
          return false;

        return TryGetStringFromPropertyValue2( contentPresenterContentValue, out stringValue );
      }

      // ToString is used only when it differs from the type's full name, meaning the type
      // overrides it. For example, a boxed 5 gives "5", while a plain object whose ToString
      // returns its type name gives false.
      if( !( value.ToString().Equals( value.GetType().FullName ) ) )
      {
        stringValue = value.ToString();
        return true;
      }
      
      return false;
    }

    /// <summary>
    /// An XmlAttribute yields its Value and an XmlElement its InnerText. Other values give false.
    /// </summary>
    protected bool TryGetStringFromPropertyValueFromXmlSource( 
      object value, out string stringValue )
    {
      stringValue = null;

      if( value is System.Xml.XmlAttribute )
      {
        stringValue = ((System.Xml.XmlAttribute)value).Value;
        return true;
      }

      if( value is System.Xml.XmlElement )
      {
        stringValue = ((System.Xml.XmlElement)value).InnerText;
        return true;
      }
      return false;
    }

    /// <summary>
    /// Collects visual children in place, descending through non-hookable visuals and template
    /// parts so that only hookable, non-template elements are added. When correctOrder is set and
    /// the visual is a Panel, the raw children are first reordered to follow the panel's logical
    /// Children order.
    /// </summary>
    protected void PushRealVisualChildren( Visual visual, List<DependencyObject> children, 
      bool correctOrder )
    {
      int count = VisualTreeHelper.GetChildrenCount( visual );
      if( count == 0 )
        return;

      DependencyObject[] rawChildren = new DependencyObject[count];
      for( int i = 0; i < count; i++ )
      {
        rawChildren[i] = VisualTreeHelper.GetChild( visual, i );
      }

      Panel panel = visual as Panel;
      if( correctOrder && panel != null )
      {
        // A non-items-host panel is always reordered. An items-host panel is reordered only while
        // the reflected generator field is set.
        if( !panel.IsItemsHost || _panelDangerousField.GetValue( panel ) != null )
        {
          UIElementCollection logicalChildren = 
            (UIElementCollection)GetPropertyValue( panel, "Children" );
          if( logicalChildren != null )
          {
            // When the counts match and every visual child is found in Children, the Children
            // order is copied as is. Otherwise the partial reordering below is used.
            bool correct = count == logicalChildren.Count;
            if( correct )
            {
              for( int i=0; i < rawChildren.Length; i++ )
              {
                UIElement child = rawChildren[i] as UIElement;
                int index = logicalChildren.IndexOf( child );
                if( child == null || index < 0 || !object.ReferenceEquals( logicalChildren[index], child ) )
                {
                  correct = false;
                  break;
                }
              }
            }

            if( correct )
            {
              int index = 0;
              foreach( UIElement item in logicalChildren )
              {
                rawChildren[index] = item;
                index++;
              }
            }
            else
            {
              // Moves each logical child, when found at or after startStoreIndex, to the front
              // block and shifts the skipped entries right. For example, raw [X, B, A] with
              // Children [A, B] becomes [A, X, B] and then [A, B, X]. Visual-only children keep
              // their relative order after the block.
              int startStoreIndex = 0;
              foreach( UIElement item in logicalChildren )
              {
                if( item == null )
                  continue;

                int index = startStoreIndex;
                for( ; index < rawChildren.Length; index++ )
                {
                  if( object.ReferenceEquals( rawChildren[index], item ) )
                    break;
                }
                if( index != rawChildren.Length )
                {
                  for( int j = index; j > startStoreIndex; j-- )
                  {
                    rawChildren[j] = rawChildren[j - 1];
                  }
                  rawChildren[startStoreIndex] = item;
                  startStoreIndex++;
                }
              }
            }
          }
        }
      }

      foreach( DependencyObject child in rawChildren )
      {
        if( child == null )
          break;

        Visual childVisual = child as Visual;
        if( childVisual != null )
        {
          if( CanHookObjectBeCreated( childVisual ) )
          {
            FrameworkElement childFe = childVisual as FrameworkElement;
            if( childFe != null )
            {
              DependencyObject templatedParent = 
                GetTemplatedParent( childFe );

              // A template part is not added itself, but its own visual children are searched, so
              // the part is replaced by whatever nodes lie below it.
              if( templatedParent == null )
                children.Add( childVisual );
              else
                PushRealVisualChildren( childVisual, children, correctOrder );

            }
            else
            {
              children.Add( childVisual );
            }
          }
          else
          {
            // Non-hookable visuals are never added; only their descendants are searched.
            PushRealVisualChildren( childVisual, children, correctOrder );
          }
        }
      }
    }

    /// <summary>
    /// Adds the logical children that can become nodes but are not visuals, such as content
    /// elements. Visual children were already collected from the visual tree.
    /// </summary>
    protected void PushNonVisualChildren( Visual visual, List<DependencyObject> children )
    {
      IEnumerator logIEnum = LogicalTreeHelper_GetChildren( visual );
      if( logIEnum != null )
      {
        try
        {
          while( LogicalChildrenIEnumerator_MoveNext(logIEnum, visual) )
          {
            object item = LogicalChildrenIEnumerator_getCurrent(logIEnum, visual);
            if( CanHookObjectBeCreated( item ) && 
              !(item is Visual) )
            {
              children.Add( (DependencyObject)item );
            }
          }
        }
        catch( InvalidOperationException ){ } // in readOnlyFlowDoc is "A collection was modified after the enumerator was instantiated"
      }
    }

    /// <summary>
    /// Used for non-visual parents. Non-visual hookable children are always added, but a visual
    /// child is added only while it is attached to a presentation source.
    /// </summary>
    protected void PushLogicalChildren( DependencyObject obj, 
      List<DependencyObject> logicalChildren )
    {
      IEnumerator logIEnum = LogicalTreeHelper_GetChildren( obj );
      if( logIEnum != null )
      {
        try
        {
          while( LogicalChildrenIEnumerator_MoveNext( logIEnum, obj ) )
          {
            bool isRoot;
            object item = LogicalChildrenIEnumerator_getCurrent( logIEnum, obj );
            if( CanHookObjectBeCreated( item ) )
            {
              isRoot = true;
              Visual visual = item as Visual;
              if( visual != null )
              {
                if( PresentationSource_FromVisual( visual ) == null )
                  isRoot = false;
              }
              if( isRoot )
                logicalChildren.Add( (DependencyObject)item );
            }
          }
        }
        catch( InvalidOperationException ){ } // in readOnlyFlowDoc is "A collection was modified after the enumerator was instantiated"
      }
    }

    /// <summary>
    /// Climbs the visual tree while the current visual cannot become a node or is a template part,
    /// as decided by GetTemplatedParent. Returns null when the top is reached first.
    /// </summary>
    public Visual VisualToRawTCNode( Visual visual )
    {
      DependencyObject treeNode = visual;

      DependencyObject templatedParent = null;

      if( visual is FrameworkElement )
      {
        templatedParent = GetTemplatedParent( (FrameworkElement)visual );
      }
      
      while( !CanHookObjectBeCreated( treeNode ) || templatedParent != null )
      {
        DependencyObject parent = VisualTreeHelper.GetParent( treeNode );
        if( parent == null )
        {
          treeNode = null; // probably lifted dialog (we donot set it outside)
          break;
        }

        treeNode = (Visual)parent;

        templatedParent = null;
        if( treeNode is FrameworkElement )
        {
          templatedParent = GetTemplatedParent( (FrameworkElement)treeNode );
        } 
      }
      return (Visual)treeNode;
    }

    /// <summary>
    /// A raw node is returned as it is. A non-visual climbs logical parents, and a Visual3D without
    /// a logical parent continues through its visual parent. Visuals are resolved through
    /// VisualToRawTCNode.
    /// </summary>
    protected DependencyObject ObjectToRawTCNode( DependencyObject obj )
    {
      if( IsRawTCTreeNode( obj ) )
        return obj;

      if( !(obj is Visual) )
      {
        DependencyObject parent = LogicalTreeHelper_GetParent( obj );
        if( parent == null )
        {
          if( obj is System.Windows.Media.Media3D.Visual3D )
          {
            obj = VisualTreeHelper_GetParent( obj );
            if( obj == null )
              return null;
            return ObjectToRawTCNode( obj );
          }
            
          return null;
        }
        return ObjectToRawTCNode( parent );
      }

      return VisualToRawTCNode( (Visual)obj );
    }

    /// <summary>
    /// Maps any object to its raw node and then to the nearest node the tree rules allow, giving
    /// null if either step finds nothing.
    /// </summary>
    public DependencyObject ObjectToTCNode( DependencyObject obj )
    {
      DependencyObject rawTCNode = ObjectToRawTCNode( obj );

      if( rawTCNode == null )
        return null;

      return RawTCNodeToTCNode( rawTCNode );
    }
    
    /// <summary>
    /// Like ObjectToTCNode, but climbs further until the node is a Visual or a Hyperlink. It can
    /// return null if the chain ends before one is reached.
    /// </summary>
    public DependencyObject ObjectToFullTCNode( DependencyObject obj )
    {
      DependencyObject innerTCNode = ObjectToTCNode( obj );
      if( innerTCNode == null )
        return null;

      if( innerTCNode is Visual )
        return innerTCNode;

      if( innerTCNode is System.Windows.Documents.Hyperlink )
        return innerTCNode;

      DependencyObject parent = innerTCNode;
      do
      {
        parent = GetParent( parent );
      } while( parent != null && !(parent is Visual) && 
                                 !(parent is System.Windows.Documents.Hyperlink) );

      return parent;
    }

    /// <summary>
    /// A visual qualifies when it is hookable, attached to a presentation source and not a template
    /// part. A non-visual hookable object takes the verdict of its logical parent chain and fails
    /// when it has no logical parent.
    /// </summary>
    protected bool IsRawTCTreeNode( DependencyObject obj )
    {
      if( CanHookObjectBeCreated( obj ) )
      {
        Visual visual = obj as Visual;
        if( visual != null )
        {
          if( IsVisualTreeNode( visual ) )
          {
            FrameworkElement fe = obj as FrameworkElement;
            return fe == null || GetTemplatedParent( fe ) == null;
          }
        }
        else
        {
          DependencyObject parent = LogicalTreeHelper_GetParent( obj );
          if( parent == null )
            return false;

          return IsRawTCTreeNode( parent );
        }
      }
      return false;
    }
    
    /// <summary>
    /// The &amp;&amp; binds tighter than the ||, so this reads as (allowed by the rules and a raw
    /// node) or a visual root. Roots count as nodes whatever the rules say.
    /// </summary>
    public bool IsTCTreeNode( DependencyObject obj )
    {
      Visual visual = obj as Visual;
      return CanObjectBeTCNode( obj ) && IsRawTCTreeNode( obj ) ||
            ( visual != null && IsVisualRoot( visual ) );
    }
    
    /// <summary>
    /// Elements produced by a data template are reported as having no templated parent. They
    /// therefore stay visible as nodes and are not folded into the control.
    /// </summary>
    public DependencyObject GetTemplatedParent( FrameworkElement fe )
    {
      DependencyObject templatedParent = GetRawTemplatedParent( fe );

      if( templatedParent == null )
        return null;

      if( IsDataTemplateControl( fe, templatedParent ) )
      {
        return null;
      }

      return templatedParent;
    }
    
    /// <summary>
    /// When TemplatedParent is null, the negative rules can assign the visual parent as a
    /// substitute templated parent, hiding the element inside it. When TemplatedParent is set, the
    /// positive rules may lift the element out or up, and the user criteria may then reveal it.
    /// </summary>
    protected DependencyObject GetRawTemplatedParent( FrameworkElement fe )
    {
      DependencyObject templatedParent = fe.TemplatedParent;

      if( templatedParent == null )
      {
        Type type = fe.GetType();

        bool appropriateType;
        // A cached false means no rule's object type fitted this type before, so the rules are
        // skipped and null is returned.
        bool isCached = _negativeRulesTypesMap.TryGetValue( type, out appropriateType );
        if( isCached )
        {
          if( !appropriateType )
          {
            return null;
          }
        }

        DependencyObject visualParent = null;
        bool visualParentComputed = false;

        appropriateType = false;

        // The first rule whose object type and visual parent type both fit decides, and the visual
        // parent is then returned. The visual parent is looked up at most once per call.
        foreach( TCTreeCorrectionNegativeRule rule in _TCTreeCorrectionNegativeRules )
        {
          if( rule._objectType != null )
          {
            if( !( type.IsSubclassOf( rule._objectType ) ) && 
                  ( type != rule._objectType ) )
              continue;

            appropriateType = true;
          }

          if( rule._visualParentType != null )
          {
            if( !visualParentComputed )
            {
              visualParent = VisualTreeHelper.GetParent( fe );
              visualParentComputed = true;
            }
            if( visualParent == null )
              continue;
           
            if( !( visualParent.GetType().IsSubclassOf( rule._visualParentType ) ) && 
                  ( visualParent.GetType() != rule._visualParentType ) )
              continue;
          }

          if( !visualParentComputed )
          {
            visualParent = VisualTreeHelper.GetParent( fe );
            visualParentComputed = true;
          }
          if( visualParent != null )
          {
            return visualParent;
          }
        }
        // Only the first evaluation is cached. A type whose object type fitted but whose parent
        // did not is evaluated again on every call.
        if( !isCached )
        {
          _negativeRulesTypesMap[type] = appropriateType;
        }

        return null;
      }

      // The positive rules may clear the templated parent or move it one template level up.
      ApplyPositiveRulesToTemplatedParent( fe, templatedParent, out templatedParent );

      if( templatedParent != null )
      {
        // User criteria are applied only while a templated parent remains.
        ApplyUserRulesToTemplatedParent( fe, templatedParent, out templatedParent );
      }

      return templatedParent;
    }

    /// <summary>
    /// Applies the first rule whose object type, templated parent type and object name all fit. A
    /// rule with no highest templated parent type skips one template level, using the templated
    /// parent's own raw templated parent. A rule with such a type clears the templated parent when
    /// the outermost templated parent fits it, making the element a node.
    /// </summary>
    private void ApplyPositiveRulesToTemplatedParent( FrameworkElement fe, 
      DependencyObject templatedParent, out DependencyObject correctedTemplatedParent )
    {
      correctedTemplatedParent = templatedParent;

      Type type = fe.GetType();
      Type templatedParentType = templatedParent.GetType();

      bool appropriateType;
      bool isCached = _positiveRulesTypesMap.TryGetValue( type, out appropriateType );
      if( isCached )
      {
        if( !appropriateType )
        {
          return;
        }
      }

      // Computed lazily, at most once per call, and shared by every rule that needs it.
      Type appropriateHighestTemplatedParentType = null;
      string appropriateName = null;

      appropriateType = false;

      foreach( TCTreeCorrectionPositiveRule rule in _TCTreeCorrectionPositiveRules )
      {
        if( rule._objectType != null )
        {
          if( !( type.IsSubclassOf( rule._objectType ) ) && 
                ( type != rule._objectType ) )
            continue;
        }
        // A rule without an object type applies to every type, so the type is not cached as
        // one that no rule fits.
        appropriateType = true;

        if( rule._templatedParentType == null ||
            templatedParentType.IsSubclassOf( rule._templatedParentType ) ||
            templatedParentType == rule._templatedParentType )
        {
          if( rule._objectName != null )
          {
            // The element's Name is read once, when the first rule that names an object is
            // reached.
            if( appropriateName == null )
              appropriateName = fe.Name;
            if( !( rule._objectName.Equals( appropriateName ) ) )
              continue;
          }

          if( rule._highestTemplatedParentType == null )
          {
            if( templatedParent is FrameworkElement )
              correctedTemplatedParent = 
                GetRawTemplatedParent( (FrameworkElement)templatedParent );
            else
              correctedTemplatedParent = null;
            break;
          }
          else
          {
            if( appropriateHighestTemplatedParentType == null )
            {
              if( templatedParent is FrameworkElement )
              {
                DependencyObject highestLevelTemplatedParent =
                  GetHighestLevelTemplatedParent( (FrameworkElement)templatedParent );
                if( highestLevelTemplatedParent == null )
                  appropriateHighestTemplatedParentType = templatedParentType;
                else
                  appropriateHighestTemplatedParentType = highestLevelTemplatedParent.GetType();
              } 
              else
              {
                appropriateHighestTemplatedParentType = templatedParentType;
              }
            }
            if( appropriateHighestTemplatedParentType == null || 
              appropriateHighestTemplatedParentType.IsSubclassOf( rule._highestTemplatedParentType ) ||
              appropriateHighestTemplatedParentType == rule._highestTemplatedParentType )
            {
              correctedTemplatedParent = null;
              break;
            }
          }
        }
      }
      // Records whether any rule's object type fitted, so later elements of a type no rule fits
      // can return at once.
      if( !isCached )
      {
        _positiveRulesTypesMap[type] = appropriateType;
      }
    }

    /// <summary>
    /// When the templated parent matches _compositeControls, or its owning ItemsControl matches
    /// _compositeItemsControls, the element is lifted one template level. For example, a criterion
    /// for Button gives a TextBlock in a Button's template the Button's own raw templated parent,
    /// usually null, so the TextBlock becomes a node.
    /// </summary>
    private void ApplyUserRulesToTemplatedParent( FrameworkElement fe, 
      DependencyObject templatedParent, out DependencyObject correctedTemplatedParent )
    {
      bool isAppropriate = false;
      if( _compositeControls != null )
      {
        isAppropriate = IsAppropriateToCriteria( templatedParent, _compositeControls );
      }
      if( !isAppropriate && _compositeItemsControls != null )
      {
        System.Windows.Controls.ItemsControl itemsControlObject =
          System.Windows.Controls.ItemsControl.ItemsControlFromItemContainer( templatedParent );
        if( itemsControlObject != null )
        {
          isAppropriate = IsAppropriateToCriteria( itemsControlObject, 
            _compositeItemsControls );
        }
      }
      if( isAppropriate )
      {
        if( templatedParent is FrameworkElement )
        {
          correctedTemplatedParent = 
            GetRawTemplatedParent( (FrameworkElement)templatedParent );
        }
        else
        {
          correctedTemplatedParent = null;
        }
        return;
      }
      correctedTemplatedParent = templatedParent;
    }

    /// <summary>
    /// A row matches when its type name equals the short or full type name, or is null, and its
    /// name equals the control's Name, or is null. A row with both fields null never matches, so
    /// blank rows have no effect.
    /// </summary>
    private bool IsAppropriateToCriteria( DependencyObject control, TemplateShowingCriterion[] criterias )
    {
      string typeName_Short = control.GetType().Name;
      string typeName_Full = control.GetType().FullName;
      string name = null;
      FrameworkElement fe = control as FrameworkElement;
      if( fe != null )
        name = fe.Name;
      for( int i=0; i < criterias.Length; i++ )
      {
        if( criterias[i].typeName == null ||
          criterias[i].typeName.Equals( typeName_Short ) ||
          criterias[i].typeName.Equals( typeName_Full ) )
        {
          if( criterias[i].name == null ||
            criterias[i].name.Equals( name ) )
          {
            if( criterias[i].name != null || criterias[i].typeName != null )
              return true;
          }
        }
      }
      return false;
    }

    /// <summary>
    /// Follows the TemplatedParent chain to the outermost templated parent. It returns null when fe
    /// has none and stops at the first parent that is not a FrameworkElement.
    /// </summary>
    protected DependencyObject GetHighestLevelTemplatedParent( FrameworkElement fe )
    {
      DependencyObject result = null;
      DependencyObject templatedParent = FrameworkElement_getTemplatedParent( fe );
      while( templatedParent != null )
      {
        result = templatedParent;
        FrameworkElement feTemplatedParent = result as FrameworkElement;
        if( feTemplatedParent == null )
          templatedParent = null;
        else
          templatedParent = FrameworkElement_getTemplatedParent( feTemplatedParent );
      }
      return result;
    }

    /// <summary>
    /// Treats an element as data-template content when its templated parent is a ContentPresenter
    /// that has no templated parent of its own, or when the same holds one template level further
    /// up. Then checks the exceptions and recurses upward.
    /// </summary>
    protected bool IsDataTemplateControl( FrameworkElement control, DependencyObject templatedParent )
    {
      if( templatedParent == null )
        return false;

      ContentPresenter contentPresenter = templatedParent as ContentPresenter;
      if( contentPresenter == null )
        return false;

      DependencyObject presenterTemplatedParent = GetRawTemplatedParent( contentPresenter );
      if( presenterTemplatedParent == null )
        return true;

      // A TextBlock directly under the presenter with no binding on Text is treated as part of the
      // control, not data content. ContentPresenter creates such elements for plain string
      // content.
      if( control is System.Windows.Controls.TextBlock )
      {
        DependencyObject textBlockParent = VisualTreeHelper_GetParent( control );
        if( (contentPresenter == textBlockParent) &&
          (!BindingOperations.IsDataBound( control, System.Windows.Controls.TextBlock.TextProperty )) )
        {
          return false;
        }
      }

      if( control is System.Windows.Controls.AccessText )
      {
        DependencyObject accessTextParent = VisualTreeHelper_GetParent( control );
        if( (contentPresenter == accessTextParent) &&
          (!BindingOperations.IsDataBound( control, System.Windows.Controls.AccessText.TextProperty )) )
        {
          return false;
        }
      }

      // Presenters inside a GroupItem template are not treated as data-template hosts.
      if( presenterTemplatedParent is System.Windows.Controls.GroupItem )
        return false;

      FrameworkElement feTemplatedParent = presenterTemplatedParent as FrameworkElement;
      if( feTemplatedParent == null )
        return false;

      DependencyObject result = GetRawTemplatedParent( feTemplatedParent );
      if( result == null )
        return true;

      return IsDataTemplateControl( feTemplatedParent, result );
    }

    /// <summary>
    /// Being attached to a presentation source is the sole test here.
    /// </summary>
    protected bool IsVisualTreeNode( Visual visual )
    {
      return !( PresentationSource_FromVisual( visual ) == null );
    }

    /// <summary>
    /// For debug
    /// </summary>
    [System.Diagnostics.Conditional( "TRACE_WPF" )]
    protected void TraceNetType( string msg, object obj )
    {
      // Calls to this method are compiled only when the TRACE_WPF symbol is defined.
      if( obj == null )
        return;

      string s = obj.GetType().FullName + " (hash = " + obj.GetHashCode().ToString() + ")";
    }

    /// <summary>
    /// Finds a presentation source from the given object: the source itself, a visual, or the first
    /// visual logical ancestor. It converts the screen point to root coordinates and hit-tests.
    /// ignoreHitTestVisibility chooses the callback that does not check IsHitTestVisible.
    /// </summary>
    public DependencyObject HitTest( DispatcherObject dispatcherObject, 
      int screenX, int screenY, bool ignoreHitTestVisibility )
    {
      PresentationSource source = dispatcherObject as PresentationSource;
      if( source == null )
      {
        Visual visual = dispatcherObject as Visual;
        if( visual == null )
        {
          // The argument must be a DependencyObject here, otherwise the cast throws.
          DependencyObject obj = (DependencyObject)dispatcherObject;
          do
          {
            obj = LogicalTreeHelper_GetParent( obj );
            if( obj == null )
              return null;
            visual = obj as Visual;
          } while( visual == null );
        }
        source = PresentationSource_FromVisual( visual );
        if( source == null )
          return null;
      }
      Visual rootVisual = source.RootVisual;
      Point point = rootVisual.PointFromScreen(
        new Point( screenX, screenY ) );

      HitTestHelper helper = new HitTestHelper( this );
      if( ignoreHitTestVisibility )
      {
        VisualTreeHelper_HitTest( rootVisual, null, 
          new HitTestResultCallback( helper.SoftHitTestCallback ),
          new PointHitTestParameters( point ) );
      }
      else
      {
        VisualTreeHelper_HitTest( rootVisual, null, 
          new HitTestResultCallback( helper.HitTestCallback ),
          new PointHitTestParameters( point ) );
      }

      //for FlowDocument we need to apply IContentHost mechanism
      if( ( !CanHookObjectBeCreated( helper.HitObject ) &&
            !(helper.HitObject is UIElement) &&
            helper.HitObject is Visual ) ||
          helper.HitObject is IContentHost )
      {
        // Walks visual parents to the first IContentHost and asks it for the content element under
        // the point, transformed into that host's coordinates. The walk stops at the first
        // UIElement or Visual3D, and the visual hit is returned when no content element is found.
        DependencyObject obj = helper.HitObject;
        do
        {
          IContentHost contentHost = obj as IContentHost;
          if( contentHost != null )
          {
            Visual visual = obj as Visual;
            if( visual == null )
              break;
              
            GeneralTransform transform = Visual_TransformToDescendant( rootVisual, visual );
            point = (Point)WPFInvoker.CallMethod( transform, "Transform", new object[] { point }, _dispatcherPriority );
            DependencyObject resultHitObject = IContentHost_InputHitTest( contentHost, point ) as DependencyObject;
            if( resultHitObject != null )
              return resultHitObject;
          }
          if( obj is UIElement || 
              obj is System.Windows.Media.Media3D.Visual3D )
          {
            break;
          }
          obj = VisualTreeHelper_GetParent( obj );
        }
        while( obj != null );
      }
      
      return helper.HitObject;
    }

    /// <summary>
    /// Tries the strict callback first and, if its hit is not inside fe, the callback that ignores
    /// IsHitTestVisible.
    /// </summary>
    public bool IsObjectOrVisualChildUnderPoint( 
      FrameworkElement fe, int screenX, int screenY )
    {
      PresentationSource source = PresentationSource_FromVisual( fe );
      if( source == null )
        return false;
      Visual rootVisual = source.RootVisual;
      if( rootVisual == null )
        return false;
      Point point = rootVisual.PointFromScreen(
        new Point( screenX, screenY ) );

      HitTestHelper helper = new HitTestHelper( this );
      VisualTreeHelper_HitTest( rootVisual, null, 
        new HitTestResultCallback( helper.HitTestCallback ),
        new PointHitTestParameters( point ) );

      if( IsObjectVisualChild( helper.HitObject, fe ) )
        return true;
      
      helper = new HitTestHelper( this );
      VisualTreeHelper_HitTest( rootVisual, null, 
        new HitTestResultCallback( helper.SoftHitTestCallback ),
        new PointHitTestParameters( point ) );
      
      return IsObjectVisualChild( helper.HitObject, fe );
    }

    /// <summary>
    /// Visuals and Visual3Ds are tested directly with IsAncestorOf. Other objects climb the logical
    /// tree to the nearest visual first and give false if there is none.
    /// </summary>
    private bool IsObjectVisualChild( DependencyObject obj, FrameworkElement of )
    {
      if( obj == null )
        return false;

      if( obj is Visual || obj is System.Windows.Media.Media3D.Visual3D )
        return of.IsAncestorOf( obj );
      
      DependencyObject parent = obj;
      Visual visual;
      do
      {
        parent = LogicalTreeHelper_GetParent( parent );
        if( parent == null )
          return false;
        visual = parent as Visual;
      } while( visual == null );
      return of.IsAncestorOf( visual );
    }

    /// <summary>
    /// Records the accepted hit in HitObject. The two callbacks differ only in whether
    /// IsHitTestVisible is checked.
    /// </summary>
    protected class HitTestHelper
    {
      public DependencyObject HitObject = null;
      public WPFServices_Internal _services;
      public HitTestHelper( WPFServices_Internal services )
      {
        _services = services;
      }

      /// <summary>
      /// Skips a hit whose element has IsHitTestVisible false, or whose element or any visual
      /// ancestor is invisible, and continues to the next result.
      /// </summary>
      public HitTestResultBehavior HitTestCallback( HitTestResult result )
      {
        UIElement uie = result.VisualHit as UIElement;
        if( uie != null )
        {
          bool isHitTestVisible = (bool)WPFInvoker.CallMethod( 
            uie, "get_IsHitTestVisible", null, _dispatcherPriority );
          if( !isHitTestVisible )
            return HitTestResultBehavior.Continue;
        }

        bool visible = true;
        DependencyObject current = result.VisualHit;
        do
        {
          UIElement ue = current as UIElement;
          if( ue != null )
          {
            bool isVisible = (bool)WPFInvoker.CallMethod( ue, "get_IsVisible", null,
              _dispatcherPriority );
            if( !isVisible )
            {
              visible = false;
              break; // do
            }
          }
          current = _services.VisualTreeHelper_GetParent( current );
        } while( current != null );

        if( !visible )
          return HitTestResultBehavior.Continue;

        // HitObject is assigned before the type-name check, so an element skipped by that check
        // remains recorded if no later hit is accepted.
        HitObject = result.VisualHit;

        if( HitObject != null && HitObject.GetType().
          FullName.Equals("Microsoft.Windows.Design.Interaction.DesignerView+OpaqueElement") )
        // for minimizing residence by my self
        {
          return HitTestResultBehavior.Continue;
        }
        return HitTestResultBehavior.Stop;
      }

      /// <summary>
      /// Same visibility walk and recording as HitTestCallback, without the IsHitTestVisible
      /// filter.
      /// </summary>
      public HitTestResultBehavior SoftHitTestCallback( HitTestResult result )
      {
        bool visible = true;
        DependencyObject current = result.VisualHit;
        do
        {
          UIElement ue = current as UIElement;
          if( ue != null )
          {
            bool isVisible = (bool)WPFInvoker.CallMethod( ue, "get_IsVisible", null,
              _dispatcherPriority );
            if( !isVisible )
            {
              visible = false;
              break; // do
            }
          }
          current = _services.VisualTreeHelper_GetParent( current );
        } while( current != null );

        if( !visible )
          return HitTestResultBehavior.Continue;

        HitObject = result.VisualHit;

        if( HitObject != null && HitObject.GetType().
          FullName.Equals("Microsoft.Windows.Design.Interaction.DesignerView+OpaqueElement") )
        // for minimizing residence by my self
        {
          return HitTestResultBehavior.Continue;
        }
        return HitTestResultBehavior.Stop;
      }
    }

    /// <summary>
    /// Takes the union of the element's rectangles in the content host, converts its four corners
    /// to window pixels, then picks the corner with the smallest x and the one with the smallest y.
    /// With corners ordered 0 top-left, 1 top-right, 2 bottom-left and 3 bottom-right, i ^ 3 gives
    /// the opposite corner. For example, union {10,20,110,50} unrotated gives i1 = i2 = 0, width
    /// 110 - 10 = 100 and height 50 - 20 = 30.
    /// </summary>
    private bool TryGetTextElementWindowRect( 
      System.Windows.Documents.TextElement te, IContentHost contentHost, out Rect rect )
    {
      rect = new Rect();

      Visual contentHostVisual = contentHost as Visual;
      if( contentHostVisual == null )
        return false;
      IList<Rect> rectangles = IContentHost_GetRectangles( contentHost, te );
      if( rectangles == null )
        return false;

      // An empty rectangle list gives false, just as a null list does.
      if( rectangles.Count == 0 )
        return false;

      double left = rectangles[0].Left;
      double top = rectangles[0].Top;
      double right = rectangles[0].Right;
      double bottom = rectangles[0].Bottom;
      for( int i = 1; i < rectangles.Count; i++ )
      {
        if( rectangles[i].Left < left )
          left = rectangles[i].Left;
        if( rectangles[i].Top < top )
          top = rectangles[i].Top;
        if( rectangles[i].Right > right )
          right = rectangles[i].Right;
        if( rectangles[i].Bottom > bottom )
          bottom = rectangles[i].Bottom;
      }
      double[] rawRect = 
        new double[] { left, top, right, top, left, bottom, right, bottom };

      ConvertControlToWindow( contentHostVisual, rawRect );
      int i1 = 0, i2 = 0;
      // A strict less-than keeps the earliest corner on ties.
      for( int i = 1; i < 4; i++ )
      {
        if( rawRect[i*2] < rawRect[i1*2] )
          i1 = i;
        if( rawRect[i*2+1] < rawRect[i2*2+1] )
          i2 = i;
      }
      rect.X = rawRect[i1*2];
      rect.Y = rawRect[i2*2+1];
      rect.Width = rawRect[(i1^3)*2] - rect.Left;
      rect.Height = rawRect[(i2^3)*2+1] - rect.Top;

      return true;
    }

    /// <summary>
    /// At each level, the content-host children are tried first. Then the search recurses into
    /// every visual child in order and stops at the first success.
    /// </summary>
    private bool TryGetTextElementWindowRect( 
      System.Windows.Documents.TextElement te, Visual searchFrom, out Rect rect )
    {
      rect = new Rect();

      int childrenCount = VisualTreeHelper_GetChildrenCount( searchFrom );

      DependencyObject[] children = new DependencyObject[childrenCount];

      for( int i=0; i < childrenCount; i++ )
      {
        DependencyObject child = VisualTreeHelper_GetChild( searchFrom, i );
        IContentHost contentHost = child as IContentHost;
        if( contentHost != null )
        {
          if( TryGetTextElementWindowRect( te, contentHost, out rect ) )
            return true;
        }
        children[i] = child;
      }

      foreach( DependencyObject child in children )
      {
        Visual childVisual = child as Visual;
        if( childVisual == null )
          continue;
        if( TryGetTextElementWindowRect( te, childVisual, out rect ) )
          return true;
      }
      return false;
    }

    /// <summary>
    /// Finds the nearest visual logical ancestor and measures the element through it as a content
    /// host or by searching below it. Failure gives a rectangle with NaN position and zero size.
    /// </summary>
    public Rect GetTextElementWindowRect( System.Windows.Documents.TextElement te )
    {
      Rect zeroRect = new Rect( double.NaN, double.NaN, 0d, 0d );

      DependencyObject obj = te;
      do
      {
        obj = LogicalTreeHelper_GetParent( obj );
        if( obj is Visual )
          break;
      } while( obj != null );

      if( obj != null )
      {
        IContentHost contentHost = obj as IContentHost;
        Rect result;
        if( contentHost != null )
        {
          if( TryGetTextElementWindowRect( te, contentHost, out result ) )
            return result;

          return zeroRect;
        }
        else
        {
          Visual visual = obj as Visual;
          if( visual != null )
          {
            if( TryGetTextElementWindowRect( te, visual, out result ) )
              return result;
            
            return zeroRect;
          }
        }
      }

      return zeroRect;
    }
    
    /// <summary>
    /// Collects the non-zero window handles of every HwndSource currently registered with
    /// PresentationSource.
    /// </summary>
    public IntPtr[] GetWindows()
    {
      List<IntPtr> result = new List<IntPtr>();
      
      foreach( object item in PresentationSource.CurrentSources )
      {
        HwndSource hWndSource = item as HwndSource;
        if( hWndSource != null )
        {
          IntPtr ptr = hWndSource.Handle;
          if( ptr != IntPtr.Zero )
          {
            result.Add( ptr );
          }
        }
      }
      
      return result.ToArray();
    }

    private delegate object PropertyGetter();

    /// <summary>
    /// We wish to have possibility to read a value of a property in a non-WPF application thread
    /// with help of Invoke dispatcher method
    /// </summary>
    protected object GetPropertyValue( DispatcherObject obj, string PropertyName )
    {
      // PropertyName must be the CLR property name, because the "get_" prefix turns it into the
      // getter method name that WPFInvoker calls.
      return WPFInvoker.CallMethod( obj, "get_" + PropertyName, null, _dispatcherPriority );
    }
    
    // It works slowly in a non-WPF application thread (about 30 ms on P1000)
    private delegate DependencyObject VisualTreeHelper_GetParent_Delegate( DependencyObject obj );
    /// <summary>
    /// Each marshalled wrapper reuses one delegate per instance created here, instead of building a
    /// new one per call.
    /// </summary>
    VisualTreeHelper_GetParent_Delegate _visualTreeHelper_GetParent_Delegate = 
      new VisualTreeHelper_GetParent_Delegate( VisualTreeHelper.GetParent );
    /// <summary>
    /// Every wrapper below follows one pattern: call directly when the current thread owns the
    /// object, otherwise run the same call synchronously on the object's dispatcher at
    /// _dispatcherPriority and wait for its result.
    /// </summary>
    protected DependencyObject VisualTreeHelper_GetParent( DependencyObject obj )
    {
      if( obj.CheckAccess() )
        return VisualTreeHelper.GetParent( obj );
      else
        // slow work (color - dark pink)
        return (DependencyObject)WPFInvoker.SyncInvoke( obj.Dispatcher, _dispatcherPriority, _visualTreeHelper_GetParent_Delegate, new object[] { obj } );
    }
    
    private delegate int VisualTreeHelper_GetChildrenCount_Delegate( DependencyObject obj );
    VisualTreeHelper_GetChildrenCount_Delegate _visualTreeHelper_GetChildrenCount_Delegate = 
      new VisualTreeHelper_GetChildrenCount_Delegate( VisualTreeHelper.GetChildrenCount );
    protected int VisualTreeHelper_GetChildrenCount( DependencyObject obj )
    {
      if( obj.CheckAccess() )
        return VisualTreeHelper.GetChildrenCount( obj );
      else
        // slow work (color - dark pink)
        return (int)WPFInvoker.SyncInvoke( obj.Dispatcher, _dispatcherPriority, _visualTreeHelper_GetChildrenCount_Delegate, new object[] { obj } );
    }
    
    private delegate DependencyObject VisualTreeHelper_GetChild_Delegate( DependencyObject obj, int childIndex );
    VisualTreeHelper_GetChild_Delegate _visualTreeHelper_GetChild_Delegate = 
      new VisualTreeHelper_GetChild_Delegate( VisualTreeHelper.GetChild );
    protected DependencyObject VisualTreeHelper_GetChild( DependencyObject obj, int childIndex )
    {
      if( obj.CheckAccess() )
        return VisualTreeHelper.GetChild( obj, childIndex );
      else
        // slow work (color - dark pink)
        return (DependencyObject)WPFInvoker.SyncInvoke( obj.Dispatcher, _dispatcherPriority, _visualTreeHelper_GetChild_Delegate, new object[] { obj, childIndex } );
    }
    
    private delegate Transform VisualTreeHelper_GetTransform_Delegate( Visual visual );
    VisualTreeHelper_GetTransform_Delegate _visualTreeHelper_GetTransform_Delegate = 
      new VisualTreeHelper_GetTransform_Delegate( VisualTreeHelper.GetTransform );
    protected Transform VisualTreeHelper_GetTransform( Visual visual )
    {
      if( visual.CheckAccess() )
        return VisualTreeHelper.GetTransform( visual );
      else
        // slow work (but better than previous) (color - dark pink)
        return (Transform)WPFInvoker.SyncInvoke( visual.Dispatcher, _dispatcherPriority, _visualTreeHelper_GetTransform_Delegate, new object[] { visual } );
    }
    
    private delegate Vector VisualTreeHelper_GetOffset_Delegate( Visual visual );
    VisualTreeHelper_GetOffset_Delegate _visualTreeHelper_GetOffset_Delegate = 
      new VisualTreeHelper_GetOffset_Delegate( VisualTreeHelper.GetOffset );
    protected Vector VisualTreeHelper_GetOffset( Visual visual )
    {
      if( visual.CheckAccess() )
        return VisualTreeHelper.GetOffset( visual );
      else
        // slow work (but better than previous) (color - dark pink)
        return (Vector)WPFInvoker.SyncInvoke( visual.Dispatcher, _dispatcherPriority, _visualTreeHelper_GetOffset_Delegate, new object[] { visual } );
    }
    
    private delegate void VisualTreeHelper_HitTest_Delegate( 
      Visual rootVisual, HitTestFilterCallback filterCallback, 
      HitTestResultCallback resultCallback, HitTestParameters hitTestParameters );
    VisualTreeHelper_HitTest_Delegate _visualTreeHelper_HitTest_Delegate =
      new VisualTreeHelper_HitTest_Delegate( VisualTreeHelper.HitTest );
    protected void VisualTreeHelper_HitTest( Visual rootVisual, HitTestFilterCallback filterCallback, 
      HitTestResultCallback resultCallback, HitTestParameters hitTestParameters )
    {
      if( rootVisual.CheckAccess() )
        VisualTreeHelper.HitTest( rootVisual, filterCallback, resultCallback, hitTestParameters );
      else
        // slow work (but better than previous) (color - dark pink)
        WPFInvoker.SyncInvoke( rootVisual.Dispatcher, _dispatcherPriority, _visualTreeHelper_HitTest_Delegate, new object[] { rootVisual, filterCallback, resultCallback, hitTestParameters } );
    }
    
    private delegate DependencyObject LogicalTreeHelper_GetParent_Delegate( DependencyObject obj );
    LogicalTreeHelper_GetParent_Delegate _logicalTreeHelper_GetParent_Delegate =
      new LogicalTreeHelper_GetParent_Delegate( LogicalTreeHelper.GetParent );
    protected DependencyObject LogicalTreeHelper_GetParent( DependencyObject obj )
    {
      if( obj.CheckAccess() )
        return LogicalTreeHelper.GetParent( obj );
      else
        // slow work (but better than previous) (color - dark pink)
        return (DependencyObject)WPFInvoker.SyncInvoke( obj.Dispatcher, _dispatcherPriority, _logicalTreeHelper_GetParent_Delegate, new object[] { obj } );
    }
    
    private delegate System.Collections.IEnumerator LogicalTreeHelper_GetChildren_Delegate( DependencyObject obj );
    /// <summary>
    /// Starts null and is created on the first cross-thread call. It is bound to
    /// LogicalTreeHelper_GetChildren itself, so the marshalled call re-enters this method on the
    /// owning thread, where CheckAccess succeeds and the direct branch runs.
    /// </summary>
    LogicalTreeHelper_GetChildren_Delegate _logicalTreeHelper_GetChildren_Delegate = null;
    protected System.Collections.IEnumerator LogicalTreeHelper_GetChildren( DependencyObject obj )
    {
      if( obj.CheckAccess() )
      {
        System.Collections.IEnumerable result = LogicalTreeHelper.GetChildren( obj );
        if( result == null )
          return null;
        return result.GetEnumerator();
      }
      else
      {
        if( _logicalTreeHelper_GetChildren_Delegate == null )
          _logicalTreeHelper_GetChildren_Delegate = (LogicalTreeHelper_GetChildren_Delegate)Delegate.CreateDelegate( typeof( LogicalTreeHelper_GetChildren_Delegate ), this, "LogicalTreeHelper_GetChildren" );
        // slow work (but better than previous) (color - dark pink)
        return (System.Collections.IEnumerator)WPFInvoker.SyncInvoke( obj.Dispatcher, _dispatcherPriority, _logicalTreeHelper_GetChildren_Delegate, new object[] { obj } );
      }
    }
    
    private delegate object IEnumerator_getCurrent_Delegate();
    /// <summary>
    /// An enumerator obtained for an object owned by another thread is read on that object's
    /// dispatcher. A delegate bound to this enumerator is built on every call.
    /// </summary>
    protected object LogicalChildrenIEnumerator_getCurrent( 
      System.Collections.IEnumerator enumerator, DependencyObject objForSynchronization )
    {
      if( objForSynchronization.CheckAccess() )
      {
        return enumerator.Current;
      }
      else
      {
        Delegate del = Delegate.CreateDelegate( typeof( IEnumerator_getCurrent_Delegate ), enumerator, typeof( System.Collections.IEnumerator ).GetMethod("get_Current") );
        // slow work (but better than previous) (color - dark pink)
        return WPFInvoker.SyncInvoke( 
          objForSynchronization.Dispatcher, _dispatcherPriority, del, null );
      }
    }
    
    private delegate bool IEnumerator_MoveNext_Delegate();
    /// <summary>
    /// Advances the enumerator on the dispatcher of objForSynchronization, pairing with
    /// LogicalChildrenIEnumerator_getCurrent.
    /// </summary>
    protected bool LogicalChildrenIEnumerator_MoveNext( 
      System.Collections.IEnumerator enumerator, DependencyObject objForSynchronization )
    {
      if( objForSynchronization.CheckAccess() )
      {
        return enumerator.MoveNext();
      }
      else
      {
        Delegate del = Delegate.CreateDelegate( typeof( IEnumerator_MoveNext_Delegate ), enumerator, typeof( System.Collections.IEnumerator ).GetMethod("MoveNext") );
        // slow work (but better than previous) (color - dark pink)
        return (bool)WPFInvoker.SyncInvoke( 
          objForSynchronization.Dispatcher, _dispatcherPriority, del, null );
      }
    }
    
    private delegate PresentationSource PresentationSource_FromVisual_Delegate( Visual obj );
    PresentationSource_FromVisual_Delegate _presentationSource_FromVisual_Delegate =
      new PresentationSource_FromVisual_Delegate( PresentationSource.FromVisual );
    protected PresentationSource PresentationSource_FromVisual( Visual obj )
    {
      if( obj.CheckAccess() )
        return PresentationSource.FromVisual( obj );
      else
        // slow work (but better than previous) (color - dark pink)
        return (PresentationSource)WPFInvoker.SyncInvoke( obj.Dispatcher, _dispatcherPriority, _presentationSource_FromVisual_Delegate, new object[] { obj } );
    }

    private delegate DependencyObject FrameworkElement_getTemplatedParent_Delegate();
    /// <summary>
    /// Reads TemplatedParent on fe's dispatcher through a delegate bound to fe that is built on
    /// every call.
    /// </summary>
    protected DependencyObject FrameworkElement_getTemplatedParent( FrameworkElement fe )
    {
      if( fe.CheckAccess() )
        return fe.TemplatedParent;
      else
      {
        Delegate del = Delegate.CreateDelegate( typeof( FrameworkElement_getTemplatedParent_Delegate ), fe, "get_TemplatedParent" );
        // slow work (but better than previous) (color - dark pink)
        return (DependencyObject)WPFInvoker.SyncInvoke( fe.Dispatcher, _dispatcherPriority, del, null );
      }
    }

    private delegate GeneralTransform Visual_TransformToDescendant_Delegate( Visual descendant );
    /// <summary>
    /// The delegate is bound to visual, so only the descendant is passed as an argument.
    /// </summary>
    protected GeneralTransform Visual_TransformToDescendant( Visual visual, Visual descendant )
    {
      if( visual.CheckAccess() )
        return visual.TransformToDescendant( descendant );
      else
      {
        Delegate del = Delegate.CreateDelegate( typeof( Visual_TransformToDescendant_Delegate ), visual, "TransformToDescendant" );
        // slow work (but better than previous) (color - dark pink)
        return (GeneralTransform)WPFInvoker.SyncInvoke( visual.Dispatcher, _dispatcherPriority, del, new object[] { descendant } );
      }
    }
    
    private delegate IInputElement IContentHost_InputHitTest_Delegate( Point point );
    protected IInputElement IContentHost_InputHitTest( IContentHost contentHost, Point point )
    {
      // contentHost must also be a DependencyObject, because its dispatcher is taken from this
      // cast.
      DependencyObject contentHostObject = (DependencyObject)contentHost;
      if( contentHostObject.CheckAccess() )
        return contentHost.InputHitTest( point );
      else
      {
        Delegate del = Delegate.CreateDelegate( typeof( IContentHost_InputHitTest_Delegate ), contentHost, typeof( IContentHost ).GetMethod("InputHitTest") );
        // slow work (but better than previous) (color - dark pink)
        return (IInputElement)WPFInvoker.SyncInvoke( contentHostObject.Dispatcher, _dispatcherPriority, del, new object[] { point } );
      }
    }
    
    private delegate System.Collections.ObjectModel.ReadOnlyCollection<Rect> IContentHost_GetRectangles_Delegate( ContentElement child );
    protected IList<Rect> IContentHost_GetRectangles( IContentHost contentHost, ContentElement child )
    {
      // As in IContentHost_InputHitTest, the host must be a DependencyObject to provide the
      // dispatcher for the call.
      DependencyObject contentHostObject = (DependencyObject)contentHost;
      if( contentHostObject.CheckAccess() )
        return contentHost.GetRectangles( child );
      else
      {
        Delegate del = Delegate.CreateDelegate( typeof( IContentHost_GetRectangles_Delegate ), contentHost, typeof( IContentHost ).GetMethod("GetRectangles") );
        // slow work (but better than previous) (color - dark pink)
        return (IList<Rect>)WPFInvoker.SyncInvoke( contentHostObject.Dispatcher, _dispatcherPriority, del, new object[] { child } );
      }
    }

    /// <summary>
    /// Set default priority that will be used for sync calls of WPF properties
    /// </summary>
    internal static DispatcherPriority _dispatcherPriority = DispatcherPriority.Normal;
  }
}
