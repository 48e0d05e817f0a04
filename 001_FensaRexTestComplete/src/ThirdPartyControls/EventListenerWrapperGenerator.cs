using System;
using System.Reflection;
using System.Reflection.Emit;
using System.Threading;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls
{
    /// <summary>
    /// Automates creation of proxy objects for events.
    /// </summary>
    public class EventListenerWrapperGenerator
    {
        /// <summary>
        /// Creates a wrapper generator for the specified listener type.
        /// </summary>
        /// <param name="listener_type_name">
        /// The type name for which to create a wrapper.
        /// </param>
        public EventListenerWrapperGenerator( string listener_type_name )
        {
            // Also the name of the dynamic assembly, module and type.
            m_listener_type_name = listener_type_name;
            AssemblyName assembly_name = new AssemblyName();
            assembly_name.Name = listener_type_name;
            AssemblyBuilder assembly_builder =
                Thread.GetDomain().DefineDynamicAssembly( assembly_name, AssemblyBuilderAccess.Run );
            ModuleBuilder module_builder = assembly_builder.DefineDynamicModule( listener_type_name + ".dll" );
            m_type_builder = module_builder.DefineType( listener_type_name, TypeAttributes.Public );
            // Holds the recording provider that the generated methods call into.
            m_record_provider_field = m_type_builder.DefineField( "m_record_provider", typeof( object ), FieldAttributes.Private );

            // define the one and only constructor
            Type[] RP_type = { typeof( object ) };
            ConstructorBuilder constructor_builder = 
                m_type_builder.DefineConstructor( 
                /* constructor will be generated as if it was defined as
                 * public listener_type_name(Object rp) : base ()
                 */
                MethodAttributes.Public, CallingConventions.Standard, RP_type );
            ILGenerator constructor_body = constructor_builder.GetILGenerator();

            // Calls Object's constructor on this before storing the argument.
            constructor_body.Emit( OpCodes.Ldarg_0 );
            constructor_body.Emit( OpCodes.Call, typeof( Object ).GetConstructor( new Type[0] ) );
            // Stores the constructor argument in m_record_provider.
            constructor_body.Emit( OpCodes.Ldarg_0 );
            constructor_body.Emit( OpCodes.Ldarg_1 );
            constructor_body.Emit( OpCodes.Stfld, m_record_provider_field );
            constructor_body.Emit( OpCodes.Ret );
            m_event_listener_type = null;
        }

        /// <summary>
        /// Generates an event handler method that defines a delegate wrapper.
        /// </summary>
        /// <param name="read_delegate">
        /// A delegate
        /// (for example, "void MouseDownDelegate ( object sender, MouseEventArgs mea )"
        /// that passes a message from the event to a recording provider (for example,
        /// void OnMouseDown ( object sender, MouseEventArgs mea ) defined
        /// in a recording provider class).
        /// </param>
        /// <param name="event_args_type">
        /// An event arguments type
        /// (for example, "System.Windows.Forms.MouseEventArgs" for the MouseDown
        /// event in the above "void MouseDownDelegate ( object sender, MouseEventArgs mea )" delegate definition).
        /// </param>
        public void CreateDelegateWrapper( Delegate read_delegate, Type event_args_type )
        {
            // An unresolved arguments type adds no method, and WrapDelegate then returns null for
            // it.
            if ( event_args_type == null )
            {
                // missing event args type is an error, default behavior
                return;
            }
            // A created type cannot take new methods, so later calls are ignored.
            if (m_event_listener_type != null)
            {
                /* type has already been created, bad call -
                 * not allowed to add a method to an existing type 
                 */
                return;
            }
            // A handler registered for several events of one arguments type gets one method:
            // two of the same name and signature make Mono's CreateDelegate ambiguous.
            if ( !m_defined_methods.Add( read_delegate.Method.Name + "(" + event_args_type.FullName + ")" ) )
            {
                return;
            }
            // create callback delegate here
            Type[] RP_type_and_EventArgs = { typeof( Object ), event_args_type };
            // The proxy method takes the handler's name; handlers with the same name share one
            // proxy method, and a second definition with that name and signature is added again.
            MethodBuilder delegate_builder =
                m_type_builder.DefineMethod(
                read_delegate.Method.Name,
                MethodAttributes.Public, typeof( void ),
                RP_type_and_EventArgs );
            // The body is wrapped in try with an empty catch of Object, so any exception from the
            // handler is swallowed.
            ILGenerator callback_writer = delegate_builder.GetILGenerator();

            callback_writer.BeginExceptionBlock();
            /* this is a public method of a public class
             * that looks like this
             * 
             * public void ProxyMethodName( object s, RealEventArgsType rea )
             * {
             *   try
             *   {
                        ((WrappedEventHandlerTarget)m_record_provider).Method( s, rea );
             *   }
             *   catch { }
             * }
             */
            // load first argument (this) to the stack, it's the listener object
            callback_writer.Emit( OpCodes.Ldarg_0 );
            // load the listener's m_record_provider member to the stack
            callback_writer.Emit( OpCodes.Ldfld, m_record_provider_field );
            // cast the recording provider object to the event-handling method target type
            callback_writer.Emit( OpCodes.Isinst, read_delegate.Target.GetType() );
            // load second argument to the stack, it's the "sender" object
            callback_writer.Emit( OpCodes.Ldarg_1 );
            // load third argument to the stack, it's the EventArgs type object
            callback_writer.Emit( OpCodes.Ldarg_2 );
            // call the recording provider's handler with the sender and the event arguments
            callback_writer.Emit( OpCodes.Callvirt, read_delegate.Method );
            // Catching Object catches every exception; the handler's result and any exception are
            // discarded.
            callback_writer.BeginCatchBlock( typeof( Object ) );
            callback_writer.EndExceptionBlock();
            callback_writer.Emit( OpCodes.Ret );
        }

        /// <summary>
        /// Generates a class that defines an event type, event type arguments type, and
        /// provides a delegate that passes a message from the event to the recording
        /// provider for the event.
        /// </summary>
        /// <param name="read_delegate">
        /// A delegate
        /// (for example, "void MouseDownDelegate ( object sender, MouseEventArgs mea )"
        /// that passes a message from the event to the recording provider).
        /// </param>
        /// <param name="event_args_type">
        /// An event arguments type
        /// (for example, "MouseEventArgs" for the "void MouseDownDelegate ( object sender, MouseEventArgs mea )" delegate definition).
        /// </param>
        /// <param name="event_handler_type">
        /// An event handler type
        /// (for example, "MouseEventHandler" for the MouseDownDelegate ( object sender, MouseEventArgs mea ) delegate definition).
        /// </param>
        /// <returns>A delegate that is an instance of the created wrapper class.</returns>
        public Delegate WrapDelegate( Delegate read_delegate, Type event_args_type, Type event_handler_type )
        {
            // Returning null makes the caller skip attaching this event.
            if ( event_args_type == null || event_handler_type == null )
            {
                // missing type is an error, disable by default
                return null;
            }
            // The type is created on first use, which freezes its set of methods.
            if ( m_event_listener_type == null )
            {
                // create class here
                m_event_listener_type = m_type_builder.CreateType();
            }

            // create delegate from listener instance method
            Object[] arguments = { read_delegate.Target };
            // A new listener instance per wrapped delegate, each bound to that delegate's target.
            Object listener = Activator.CreateInstance( m_event_listener_type, arguments );
            // Binds by method name, so the name must match a method defined by
            // CreateDelegateWrapper with the handler type's signature.
            return Delegate.CreateDelegate( event_handler_type, listener, read_delegate.Method.Name );
        }

        private readonly System.Collections.Generic.HashSet<string> m_defined_methods = new System.Collections.Generic.HashSet<string>();
        private TypeBuilder m_type_builder;
        private FieldBuilder m_record_provider_field;
        private Type m_event_listener_type;
        readonly private string m_listener_type_name;

        /// <summary>
        /// Returns the wrapper type name.
        /// </summary>
        public string ListenerTypeName
        {
            get
            {
                return m_listener_type_name;
            }
        }

    }
}
