/*
 * Records control events by registering handler delegates per event and, on attach, subscribing
 * them through a listener class generated at runtime with Reflection.Emit, so that a method shaped
 * like EventHandler can serve events whose handler and argument types are known only by name.
 * RegisterEvent stores descriptions. AttachToControlEvents first defines a wrapper method for each
 * description in a generator shared by every instance of the same provider type, then creates the
 * type and binds one delegate per event; DetachFromControlEvents removes what was bound. All
 * wrapper methods must be defined before the first WrapDelegate call, because the generated type
 * cannot gain methods after it is created. FindType resolves type names by searching the loaded
 * assemblies and handles a simple form of generic name.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Reflection.Emit;
using System.Threading;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls
{
    /// <summary>
    /// Base recording provider that provides functionality for event-handling wrapping.
    /// </summary>
    public class EventHandlersList : BaseRecordingProvider
    {
        /// <summary>
        /// One registration: the event name, the handler, the argument and handler type names used
        /// to build the wrapper (an empty argument type name subscribes the handler directly), an
        /// optional property of the control whose value owns the event, and obj, which is set only
        /// on the copies stored at attach time.
        /// </summary>
        private struct EventHandlerDescription
        {
            public String name;
            public Delegate handler;
            public String event_args_type_name;
            public String event_handler_type_name;
            public String object_property;
            public Object obj;
        }

        /// <summary>
        /// Registrations in the order they were added; detach leaves them in place, so the provider
        /// can be attached again.
        /// </summary>
        private ArrayList m_delegates;
        /// <summary>
        /// Copies of the registrations that were actually subscribed, each with obj set to the
        /// object that owns the event, so detach removes each handler from the object it was added
        /// to.
        /// </summary>
        private ArrayList m_attached_delegates;
        /// <summary>
        /// Static, so all providers in the process share these generators; HandlerWrappers adds at
        /// most one per listener type name.
        /// </summary>
        private static ArrayList m_handler_wrappers;
        /// <summary>
        /// Finds the generator whose name is this provider's full type name plus "EventListener",
        /// or creates and stores one, so two instances of one provider class share one generated
        /// type; for a class Ns.P the name is "Ns.PEventListener".
        /// </summary>
        protected EventListenerWrapperGenerator HandlerWrappers
        {
            get
            {
                if (m_handler_wrappers == null)
                {
                    m_handler_wrappers = new ArrayList();
                }

                String listener_type_name = GetType().FullName + "EventListener";
                foreach (EventListenerWrapperGenerator handler_wrapper in m_handler_wrappers)
                {
                    if (handler_wrapper.ListenerTypeName == listener_type_name)
                    {
                        return handler_wrapper;
                    }
                }

                EventListenerWrapperGenerator wrapper = new EventListenerWrapperGenerator(listener_type_name);
                m_handler_wrappers.Add(wrapper);
                return wrapper;
            }
        }

        /// <summary>
        /// A constructor.
        /// </summary>
        public EventHandlersList()
        {
            m_delegates = new ArrayList();
            m_attached_delegates = new ArrayList();
        }

        /// <summary>
        /// Registers a delegate for a reading control event.
        /// </summary>
        /// <param name="name">Name of the event.</param>
        /// <param name="handler">A delegate that is called when the registered event occurs.</param>
        public void RegisterEvent(String name, Delegate handler)
        {
            // This form uses System.EventArgs and System.EventHandler; because the argument type
            // name is not empty, even a plain event is routed through a generated wrapper.
            EventHandlerDescription event_descr;
            event_descr.name = name;
            event_descr.handler = handler;
            event_descr.event_args_type_name = "System.EventArgs";
            event_descr.event_handler_type_name = "System.EventHandler";
            event_descr.object_property = "";
            event_descr.obj = null;
            m_delegates.Add(event_descr);
        }

        /// <summary>
        /// Registers a delegate for a reading control event.
        /// </summary>
        /// <param name="name">Name of the event.</param>
        /// <param name="handler">A delegate that is called when the registered event occurs.</param>
        /// <param name="event_args_type_name">A type name of the event argument.</param>
        /// <param name="event_handler_type_name">A type name of the event handler.</param>
        public void RegisterEvent(String name, Delegate handler, String event_args_type_name, String event_handler_type_name)
        {
            EventHandlerDescription event_descr;
            event_descr.name = name;
            event_descr.handler = handler;
            event_descr.event_args_type_name = event_args_type_name;
            event_descr.event_handler_type_name = event_handler_type_name;
            event_descr.object_property = "";
            event_descr.obj = null;
            m_delegates.Add(event_descr);
        }

        /// <summary>
        /// Registers a delegate for a reading control event.
        /// </summary>
        /// <param name="name">Name of the event.</param>
        /// <param name="handler">A delegate that is called when the registered event occurs.</param>
        /// <param name="event_args_type_name">A type name of the event argument.</param>
        /// <param name="event_handler_type_name">A type name of the event handler.</param>
        /// <param name="object_property">A control's property that will be really binded with an event.</param>
        public void RegisterEvent(String name, Delegate handler, String event_args_type_name, String event_handler_type_name, String object_property)
        {
            // A non-empty object_property makes attach look for the event on that property's value
            // instead of on the control itself.
            EventHandlerDescription event_descr;
            event_descr.name = name;
            event_descr.handler = handler;
            event_descr.event_args_type_name = event_args_type_name;
            event_descr.event_handler_type_name = event_handler_type_name;
            event_descr.object_property = object_property;
            event_descr.obj = null;
            m_delegates.Add(event_descr);
        }

        /// <summary>
        /// Attaches the registered delegates to the control events.
        /// </summary>
        /// <param name="control">Control with event</param>
        public override void AttachToControlEvents(Object control)
        {
            // Create wrappers
            foreach (EventHandlerDescription event_description in m_delegates)
            {
                // This pass defines every wrapper method before the next pass calls WrapDelegate,
                // which creates the type. A name that FindType cannot resolve gives null, and
                // CreateDelegateWrapper then defines nothing.
                if (event_description.event_args_type_name.Length > 0)
                {
                    HandlerWrappers.CreateDelegateWrapper(event_description.handler, FindType(event_description.event_args_type_name));
                }
            }

            // Attach all handlers
            foreach (EventHandlerDescription event_description in m_delegates)
            {
                // The event owner is read once, at attach; object_property must name a public
                // property of the control's runtime type.
                Object obj = event_description.object_property.Length == 0 ? control : control.GetType().GetProperty(event_description.object_property).GetValue(control, null);
                EventHandlerDescription descr = event_description;
                // WrapDelegate returns null when either type name does not resolve, which leaves
                // descr.handler null and skips this event below.
                if (event_description.event_args_type_name.Length > 0)
                {
                    // Wrap delegates
                    descr.handler = HandlerWrappers.WrapDelegate(event_description.handler, FindType(event_description.event_args_type_name), FindType(event_description.event_handler_type_name));
                }
                else
                {
                    // With an empty argument type name the registered delegate is added as is, so
                    // its delegate type must match the event's handler type.
                    descr.handler = event_description.handler;
                }

                // Only events that got a handler are subscribed and remembered; an unresolved one
                // is left out without an error.
                if (descr.handler != null)
                {
                    // The event is looked up by name on the owner's runtime type, and the wrapper
                    // delegate is added to it.
                    obj.GetType().GetEvent(event_description.name).AddEventHandler(obj, descr.handler);
                    descr.obj = obj;
                    m_attached_delegates.Add(descr);
                }
            }
        }

        /// <summary>
        /// Removes all recording delegates from control that are associated with provider.
        /// </summary>
        public override void DetachFromControlEvents()
        {
            // Each entry holds the delegate and owner used at attach, so removal targets the right
            // object even if the control's property now returns another one.
            foreach (EventHandlerDescription event_descr in m_attached_delegates)
            {
                event_descr.obj.GetType().GetEvent(event_descr.name).RemoveEventHandler(event_descr.obj, event_descr.handler);
            }

            // The attached entries are forgotten; the registrations stay for another attach.
            m_attached_delegates.Clear();
        }

        /// <summary>
        /// For a name containing '&lt;', splits out the definition name and the argument names,
        /// resolves each by recursion and closes the type with MakeGenericType; returns null when
        /// the definition is not found.
        /// </summary>
        protected Type FindType(String typeName)
        {
            if (typeName.IndexOf("<") != -1)
            {
                int pos = typeName.IndexOf('<');
                String genericTypeName = typeName.Substring(0, pos);
                String[] genericArgs;
                if (typeName.IndexOf(",") != -1)
                {
                    // Get nummber of ,
                    int num = 0;
                    int index = 0;
                    // Counts every comma in the whole name; n commas give n + 1 argument slots.
                    while ((index = typeName.IndexOf(',', index)) != -1)
                    {
                        num++;
                        index++;
                    }
                    genericArgs = new String[num + 1];
                    int start_pos = pos + 1;
                    int a = 0;
                    // For "A<B,C>" (length 6) the first pass takes "B" from index 2; the next
                    // search from index 4 finds no comma, so end becomes 5, the '>', giving "C",
                    // and the loop stops.
                    while (true)
                    {
                        int end = typeName.IndexOf(',', start_pos);
                        if (end == -1)
                        {
                            // With no comma left, the last argument ends just before the final
                            // character, which is taken to be the closing '>'.
                            end = typeName.Length - 1;
                        }

                        genericArgs.SetValue(typeName.Substring(start_pos, end - start_pos), a++);
                        if (end >= typeName.Length - 1)
                            break;

                        start_pos = end + 1;
                    }
                }
                else
                {
                    genericArgs = new String[1];
                    // Without a comma, the single argument lies between '<' and the first '>'.
                    genericArgs[0] = typeName.Substring(pos + 1, typeName.IndexOf('>') - pos - 1);
                }

                Type type = FindType(genericTypeName);
                if (type == null)
                {
                    return null;
                }
                Type[] argTypes = new Type[genericArgs.Length];
                for (int i = 0; i < genericArgs.Length; i++)
                {
                    argTypes.SetValue(FindType(genericArgs[i]), i);
                }

                // Wrapping argTypes in an object array makes Invoke pass the whole array as
                // MakeGenericType's single Type[] parameter.
                object[] Params = new object[] { argTypes };
                // This calls MakeGenericType through reflection on the runtime Type.
                Type typeT = type.GetType();
                MethodInfo methodInfo = typeT.GetMethod("MakeGenericType");
                Type genericType = (Type)methodInfo.Invoke(type, Params);
                return genericType;
            }

            // A non-generic name is matched by exact full name against each loaded assembly in the
            // order GetAssemblies gives them. The first match wins, and null means that no loaded
            // assembly has the type.
            Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
            foreach (Assembly assembly in assemblies)
            {
                Type t = assembly.GetType(typeName);
                if (t != null)
                {
                    return t;
                }
            }

            return null;
        }
    }

    /// <summary>
    /// Builds one public listener class in its own in-memory dynamic assembly. The class has a
    /// constructor that takes the provider object, and one method per handler with the signature
    /// (Object, event argument type) that calls the handler method on the stored provider.
    /// CreateDelegateWrapper adds methods until WrapDelegate first creates the type.
    /// </summary>
    public class EventListenerWrapperGenerator
    {
        private TypeBuilder m_type_builder;
        private FieldBuilder m_record_provider_field;
        /// <summary>
        /// Null until the type is created; a non-null value tells CreateDelegateWrapper that no
        /// more methods can be added.
        /// </summary>
        private Type m_event_listener_type;
        /// <summary>
        /// Keys of the form "MethodName(ArgsFullName)". One handler used for several events with
        /// the same argument type gets a single method, while the same name with another argument
        /// type becomes an overload.
        /// </summary>
        private readonly System.Collections.Generic.HashSet<string> m_defined_methods = new System.Collections.Generic.HashSet<string>();
        private readonly String m_listener_type_name;

        public String ListenerTypeName
        {
            get { return m_listener_type_name; }
        }

        public EventListenerWrapperGenerator(String listener_type_name)
        {
            m_listener_type_name = listener_type_name;
            AssemblyName asm_name = new AssemblyName();
            asm_name.Name = listener_type_name;
            AssemblyBuilder asm = Thread.GetDomain().DefineDynamicAssembly(asm_name, AssemblyBuilderAccess.Run);
            ModuleBuilder mod = asm.DefineDynamicModule(listener_type_name + ".dll");
            m_type_builder = mod.DefineType(listener_type_name, TypeAttributes.Public);
            m_record_provider_field = m_type_builder.DefineField("m_record_provider", typeof(Object), FieldAttributes.Private);
            // The emitted constructor calls Object's constructor on this and stores its one
            // argument in m_record_provider_field.
            ConstructorBuilder cb = m_type_builder.DefineConstructor(MethodAttributes.Public, CallingConventions.Standard, new Type[] { typeof(Object) });
            {
                ILGenerator ilgen = cb.GetILGenerator();
                ConstructorInfo con_inf = typeof(Object).GetConstructor(new Type[] { });
                ilgen.Emit(OpCodes.Ldarg_0);
                ilgen.Emit(OpCodes.Call, con_inf);
                ilgen.Emit(OpCodes.Ldarg_0);
                ilgen.Emit(OpCodes.Ldarg_1);
                ilgen.Emit(OpCodes.Stfld, m_record_provider_field);
                ilgen.Emit(OpCodes.Ret);
            }

            m_event_listener_type = null;
        }

        /// <summary>
        /// Does nothing when the argument type is null, when the type is already created, or when
        /// this method name and argument type were defined before.
        /// </summary>
        public void CreateDelegateWrapper(Delegate read_delegate, Type event_args_type)
        {
            if (event_args_type == null)
            {
                return;
            }

            if (m_event_listener_type != null)
            {
                return;        // when this method is called after CreateType() throws exception
            }

            // A handler registered for several events of one arguments type gets one method.
            if (!m_defined_methods.Add(read_delegate.Method.Name + "(" + event_args_type.FullName + ")"))
            {
                return;
            }

            Type[] param_types = new Type[] { typeof(Object), event_args_type };
            // The wrapper takes the handler method's own name, so WrapDelegate can bind to it by
            // name.
            MethodBuilder method_builder = m_type_builder.DefineMethod(read_delegate.Method.Name, MethodAttributes.Public, typeof(void), param_types);
            {
                // The emitted body loads the stored provider, casts it with isinst to the
                // handler's target type, pushes the sender and the arguments, and calls the
                // handler method; the argument type must derive from the handler's EventArgs
                // parameter. The catch of Object discards anything thrown, so a failing handler
                // does not reach the code that raised the event.
                ILGenerator il = method_builder.GetILGenerator();
                il.BeginExceptionBlock();
                il.Emit(OpCodes.Ldarg_0);
                il.Emit(OpCodes.Ldfld, m_record_provider_field);
                il.Emit(OpCodes.Isinst, read_delegate.Target.GetType());
                il.Emit(OpCodes.Ldarg_1);
                il.Emit(OpCodes.Ldarg_2);
                il.Emit(OpCodes.Callvirt, read_delegate.Method);
                il.BeginCatchBlock(typeof(Object));
                il.EndExceptionBlock();
                il.Emit(OpCodes.Ret);
            }
        }


        /// <summary>
        /// Returns null for an unresolved argument or handler type. Otherwise it creates the type
        /// on first use and makes a new listener holding the handler's target for each call, then
        /// binds a delegate of the event's handler type to the wrapper method with the same name.
        /// </summary>
        public Delegate WrapDelegate(Delegate read_delegate, Type event_args_type, Type event_handler_type)
        {
            if (event_args_type == null || event_handler_type == null)
            {
                return null;
            }

            if (m_event_listener_type == null)
            {
                m_event_listener_type = m_type_builder.CreateType();
            }

            Object listener = Activator.CreateInstance(m_event_listener_type, new Object[] { read_delegate.Target });
            // Among wrapper overloads with that name, CreateDelegate binds the one whose signature
            // matches the handler type.
            return Delegate.CreateDelegate(event_handler_type, listener, read_delegate.Method.Name);
        }
    }

    public class RecordingProviderHelpers
    {
        /// <summary>
        /// Same search as EventHandlersList.FindType but without generic support. An assembly that
        /// throws is passed over, a name with an assembly part is resolved by the runtime, and null
        /// is returned when the type is not found.
        /// </summary>
        public static Type FindType(String TypeName)
        {
            Type t = null;
            AppDomain domain = AppDomain.CurrentDomain;
            Assembly[] assemblies = domain.GetAssemblies();
            foreach (Assembly assembly in assemblies)
            {
                try
                {
                    // Passing false makes a missing type give null instead of an exception.
                    t = assembly.GetType(TypeName, false);
                }
                catch
                {
                }
                if (t != null)
                {
                    break;
                }
            }
            // A comma marks a name such as "Ns.Type, AsmName", which Type.GetType can resolve even
            // from an assembly that is not loaded yet.
            if (t == null && TypeName.IndexOf(',') != -1)
            {
                try
                {
                    t = Type.GetType(TypeName, false);
                }
                catch
                {
                }
            }

            return t;
        }
    }
}
