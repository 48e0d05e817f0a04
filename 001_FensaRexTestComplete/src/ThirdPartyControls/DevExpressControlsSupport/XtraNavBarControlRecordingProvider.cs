/*
 * Records group expand and collapse events and navigation-pane state changes of a DevExpress nav
 * bar, reading the control and its event arguments through reflection, so this file references no
 * DevExpress types. The constructor only registers handlers. When the provider is attached,
 * EventHandlersList wraps each handler in a generated proxy of the named delegate type, and that
 * proxy swallows any exception the handler throws. Handlers reach the control through GetControl,
 * which is set only between AttachToControlEvents and DetachFromControlEvents.
 */
using System;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
    public class XtraNavBarControlRecordingProvider : BaseControlRecordingProvider
    {
		public XtraNavBarControlRecordingProvider() : base() 
		{
            // ActiveGroupChanged and GroupExpanded both route to OnGroupExpanded with the same
            // argument type. The wrapper generator therefore defines one proxy method for them,
            // and either event records an OnGroupExpanded event.
            RegisterEvent( "ActiveGroupChanged", new EventHandler( OnGroupExpanded ), "DevExpress.XtraNavBar.NavBarGroupEventArgs", "DevExpress.XtraNavBar.NavBarGroupEventHandler" );
            RegisterEvent( "GroupCollapsed", new EventHandler( OnGroupCollapsed ), "DevExpress.XtraNavBar.NavBarGroupEventArgs", "DevExpress.XtraNavBar.NavBarGroupEventHandler" );
            RegisterEvent( "GroupExpanded", new EventHandler( OnGroupExpanded ), "DevExpress.XtraNavBar.NavBarGroupEventArgs", "DevExpress.XtraNavBar.NavBarGroupEventHandler" );
            // The two-argument overload registers System.EventArgs and System.EventHandler, so
            // this handler gets no state in its arguments and reads the pane state from the
            // control instead.
            RegisterEvent( "NavPaneStateChanged", new EventHandler( OnNavPaneStateChanged ) );
		}

		public void OnGroupCollapsed( object sender, EventArgs e )
		{
            int groupIndex = NavBarGroupEventArgs_GetGroupIndex( e );
            // NavBarGroupEventArgs_GetGroupIndex returns -1 when the group cannot be resolved;
            // such events are dropped rather than recorded with an index.
            if ( groupIndex >= 0 )
            {
                IRecordingEvent eventObject = CreateEvent( DevExpressControlsConsts.TP_DevExpressXtraNavBarControl_OnGroupCollapsed );
                eventObject.SetData( DevExpressControlsConsts.TP_DevExpressXtraNavBarControl_GroupIndex, groupIndex );
                RecordEvent( eventObject );
            }
		}

        public void OnGroupExpanded( object sender, EventArgs e )
		{
            int groupIndex = NavBarGroupEventArgs_GetGroupIndex( e );
            if ( groupIndex >= 0 )
            {           
                IRecordingEvent eventObject = CreateEvent( DevExpressControlsConsts.TP_DevExpressXtraNavBarControl_OnGroupExpanded );
                eventObject.SetData( DevExpressControlsConsts.TP_DevExpressXtraNavBarControl_GroupIndex, groupIndex );
                RecordEvent( eventObject );
            }
		}

        public void OnNavPaneStateChanged( object sender, EventArgs e )
		{
            object control = GetControl();
            System.Reflection.PropertyInfo optionsNavPaneProperty = control.GetType().GetProperty( "OptionsNavPane" );
            if ( optionsNavPaneProperty == null )
            {
                return;
            }
            object optionsNavPaneObj = optionsNavPaneProperty.GetValue( control, null );
            if ( optionsNavPaneObj== null )
            {
                return;
            }
            System.Reflection.PropertyInfo navPaneStateProperty = optionsNavPaneObj.GetType().GetProperty( "NavPaneState" );
            if (navPaneStateProperty == null)
            {
                return;
            }
            object navPaneState = navPaneStateProperty.GetValue( optionsNavPaneObj, null );
            if ( navPaneState == null )
            {
                return;
            }
            // Compares the enum's name, not its number, so any state other than "Expanded" records
            // a collapsed event.
            bool isExpanded = navPaneState.ToString() == "Expanded";
            IRecordingEvent eventObject = CreateEvent(
                isExpanded ? DevExpressControlsConsts.TP_DevExpressXtraNavBarControl_OnExpanded : DevExpressControlsConsts.TP_DevExpressXtraNavBarControl_OnCollapsed );
            RecordEvent( eventObject );
        }

        private int NavBarGroupEventArgs_GetGroupIndex( object e )
        {
            System.Reflection.PropertyInfo groupProperty = e.GetType().GetProperty( "Group" );
            if ( groupProperty == null )
            {
                return -1;
            }
            object groupObj = groupProperty.GetValue( e, null );
            if ( groupObj == null )
            {
                return -1;
            }
            object controlObj = GetControl();
            System.Reflection.PropertyInfo groupsProperty = controlObj.GetType().GetProperty( "Groups" );
            if ( groupsProperty == null )
            {
                return -1;
            }
            object groupsObj = groupsProperty.GetValue( controlObj, null );
            if ( groupsObj == null )
            {
                return -1;
            }
            // IList.IndexOf returns -1 when the group is not in the collection, which callers
            // treat like the earlier lookup failures. For example, the third group in Groups gives
            // 2.
            return ( (System.Collections.IList)groupsObj ).IndexOf( groupObj );
        }
    }
}
