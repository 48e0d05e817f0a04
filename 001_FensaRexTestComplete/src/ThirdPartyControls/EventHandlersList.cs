using System;
using System.Collections;
using System.Reflection;
using System.Reflection.Emit;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls
{
    public class EventHandlersList : BaseRecordingProvider
    {
        /// <summary>
        /// Registrations in the order RegisterEvent was called; entries are copied (struct) when
        /// attached, so the stored handlers here stay the unwrapped originals.
        /// </summary>
        private ArrayList m_delegates;

        /// <summary>
        /// Entries actually attached, each holding the wrapped handler and the object it was added
        /// to, so detaching removes exactly what was added.
        /// </summary>
        private ArrayList m_attached_delegates;

        // This cache of wrapper generators ensures that each type name
        // has no more than 1 event wrapper generator. Too many wrappers
        // will create a memory leak.
        private static ArrayList m_handler_wrappers;

        /// <summary>
        /// Select handler wrapper generator
        /// </summary>
        protected EventListenerWrapperGenerator HandlerWrappers
        {
            // One generator per listener type name, shared by every instance of the same provider
            // class; the list is static and never shrinks.
            get
            {
                if ( m_handler_wrappers == null )
                {
                    m_handler_wrappers = new ArrayList();
                }
                // The name is this class's full name plus "EventListener", so two instances of one
                // provider class share a dynamic type and its defined methods.
                string listener_type_name = this.GetType().FullName + "EventListener";
                foreach ( EventListenerWrapperGenerator wrapper in m_handler_wrappers )
                {
                    if ( wrapper.ListenerTypeName == listener_type_name )
                    {
                        return wrapper;
                    }
                }
                EventListenerWrapperGenerator generator = new EventListenerWrapperGenerator( listener_type_name );
                m_handler_wrappers.Add( generator );
                return generator;
            }
        }

        /// <summary>
        /// Creates the internal structures of the object.
        /// </summary>
        public EventHandlersList()
        {
            m_delegates = new ArrayList();
            m_attached_delegates = new ArrayList();
        }

        /// <summary>
        /// Registers the event handler for the event to be wrapped.
        /// </summary>
        /// <param name="name">the name of the event.</param>
        /// <param name="handler">the delegate to handle this event.</param>
        public void RegisterEvent( string name, Delegate handler )
        {
            EventHandlerDescription ed = new EventHandlerDescription();
            ed.name = name;
            ed.handler = handler;
            ed.event_args_type_name = "System.EventArgs";
            ed.event_handler_type_name = "System.EventHandler";
            ed.object_property = "";
            ed.obj = null;
            m_delegates.Add( ed );
        }

        /// <summary>
        /// Registers the event handler for the event to be wrapped.
        /// </summary>
        /// <param name="name">the name of the event.</param>
        /// <param name="handler">the delegate to handle this event.</param>
        /// <param name="event_args_type_name">the name of the type derived from System.EventArgs.</param>
        /// <param name="event_handler_type_name">the name of the type derived from System.Delegate.</param>
        public void RegisterEvent( string name, Delegate handler, string event_args_type_name, string event_handler_type_name )
        {
            EventHandlerDescription ed = new EventHandlerDescription();
            ed.name = name;
            ed.handler = handler;
            ed.event_args_type_name = event_args_type_name;
            ed.event_handler_type_name = event_handler_type_name;
            ed.object_property = "";
            ed.obj = null;
            m_delegates.Add( ed );
        }

        /// <summary>
        /// Registers the event handler for the event to be wrapped.
        /// </summary>
        /// <param name="name">the name of the event.</param>
        /// <param name="handler">the delegate to handle this event.</param>
        /// <param name="event_args_type_name">the name of the type derived from System.EventArgs.</param>
        /// <param name="event_handler_type_name">the name of the type derived from System.Delegate.</param>
        /// <param name="object_property">the property of the control to which the event is attached.</param>
        public void RegisterEvent( string name, Delegate handler, string event_args_type_name, string event_handler_type_name, string object_property )
        {
            EventHandlerDescription ed = new EventHandlerDescription();
            ed.name = name;
            ed.handler = handler;
            ed.event_args_type_name = event_args_type_name;
            ed.event_handler_type_name = event_handler_type_name;
            ed.object_property = object_property;
            ed.obj = null;
            m_delegates.Add( ed );
        }

        /// <summary>
        /// Used to attach event handlers to a control.
        /// </summary>
        /// <param name="control">the source control.</param>
        public override void AttachToControlEvents( object control )
        {
            // define all wrapper methods before the wrapper type is created
            foreach ( EventHandlerDescription ed in m_delegates )
            {
                // All wrapper methods must be defined before the first WrapDelegate call creates
                // the type; after that, CreateDelegateWrapper silently adds nothing.
                if ( ed.event_args_type_name.Length > 0 )
                {
                    HandlerWrappers.CreateDelegateWrapper(ed.handler, FindType(ed.event_args_type_name));
                }
            }
            // Second pass: the wrapper type now exists, so each handler can be bound to an
            // instance of it.
            foreach ( EventHandlerDescription ed in m_delegates )
            {
                object obj;
                if ( ed.object_property.Length == 0 )
                {
                    obj = control;
                }
                else
                {
                    // A non-empty object_property attaches the event to that property's value
                    // rather than to the control itself.
                    obj = control.GetType().GetProperty( ed.object_property ).GetValue( control, null );
                }
                // ed2 is a copy of the struct, so changing its handler and obj leaves the entry in
                // m_delegates untouched.
                EventHandlerDescription ed2 = ed;
                // create wrapper for this event argument and store it
                if (ed.event_args_type_name.Length>0)
                {
                    ed2.handler =
                        HandlerWrappers.WrapDelegate(
                          ed.handler,
                          FindType(ed.event_args_type_name),
                          FindType(ed.event_handler_type_name)
                          );
                }
                else
                {
                    ed2.handler = ed.handler;
                }
                // attach event
                if ( ed2.handler != null )
                {
                    // A null handler means a type name failed to resolve; that event is skipped
                    // and not tracked for detaching.
                    obj.GetType().GetEvent( ed.name ).AddEventHandler( obj, ed2.handler );
                    // save this event handler
                    ed2.obj = obj;
                    m_attached_delegates.Add( ed2 );
                }
            }
        }


        /// <summary>
        /// Removes all event handlers from the control.
        /// </summary>
        public override void DetachFromControlEvents()
        {
            // Removes the same delegate instances that were added, which is required for
            // RemoveEventHandler to find them.
            foreach ( EventHandlerDescription ed in m_attached_delegates )
            {
                ed.obj.GetType().GetEvent( ed.name ).RemoveEventHandler( ed.obj, ed.handler );
            }
            // Forgets what was attached; the registrations stay, so the provider can be attached
            // again.
            m_attached_delegates.Clear();
        }
        /// <summary>
        /// Value type: copies in foreach and assignment never alias the stored entry.
        /// </summary>
        private struct EventHandlerDescription
        {
            public string name;
            public Delegate handler;

            public string event_args_type_name;
            public string event_handler_type_name;

            public string object_property;
            public object obj;
        }

        /// <summary>
        /// finds the type by its name, can construct generic types
        /// <example>, ClassName&lt;ArgName&gt;.</example>
        /// </summary>
        /// <param name="typeName">The type name.</param>
        /// <returns>The requested type.</returns>
        protected Type FindType(string typeName)
        {
            // support generic type names, eg ClassName<ArgName>
            if (typeName.IndexOf("<") != -1)
            {
                // Example: "A<B,C>" gives outer "A" and arguments "B" and "C"; each name is
                // resolved recursively.
                int bracketIndex = typeName.IndexOf('<');
                string outerTypeName = typeName.Substring(0, bracketIndex);
                string[] argNames;
                if (typeName.IndexOf(",") != -1)
                {
                    // first count commas
                    int comma_count = 0;
                    int comma_ix = 0;
                    // Counts every comma in the whole name, so the array has one slot per argument
                    // at the top level only.
                    while ((comma_ix = typeName.IndexOf(',',comma_ix)) != -1)
                    {
                        comma_count++;
                        comma_ix++;
                    }
                    // make an array to store the type names, one more than the commas
                    argNames = new string[ comma_count + 1];
                    // fill it
                    int start_ix = bracketIndex + 1;
                    int end_ix= 0;
                    for (int i = 0; ; i++)
                    {
                        end_ix = typeName.IndexOf(',',start_ix);
                        if (end_ix == -1)
                        {
                            // the last argument ends at the closing bracket
                            end_ix = typeName.Length-1;
                        }
                        // The last argument stops before the closing bracket at Length-1, so
                        // "A<B,C>" yields "C", not "C>".
                        argNames.SetValue( typeName.Substring(start_ix, end_ix-start_ix), i);
                        if (end_ix >= typeName.Length-1)
                        {
                            break;
                        }
                        start_ix = end_ix+1;
                    }
                }
                else
                {
                    argNames = new string[1];
                    // A single argument runs up to the first '>'.
                    argNames[0] = typeName.Substring(bracketIndex+1, typeName.IndexOf('>') - bracketIndex -1);
                }
                Type tBase= FindType(outerTypeName);
                if (tBase == null) return null;
                // Build array of generic type arg types.
                Type[] typeArgs= new Type[ argNames.Length];
                for( int i=0; i< argNames.Length; ++i)
                {
                    typeArgs.SetValue( FindType(argNames[i]), i);
                }

                // And use reflection to make the generic type.
                object[] objArgs= { typeArgs };
                // MakeGenericType is called through reflection on the resolved Type.
                Type tMake= tBase.GetType().GetMethod("MakeGenericType").Invoke(tBase, objArgs) as Type;
                return tMake;
            }
            else
            {
                // Searches the already loaded assemblies only, returning the first match or null.
                foreach (Assembly asm in AppDomain.CurrentDomain.GetAssemblies())
                {
                    Type t = asm.GetType(typeName);
                    if (t != null) return t;
                }
                return null;
            }
        }
    }
}
