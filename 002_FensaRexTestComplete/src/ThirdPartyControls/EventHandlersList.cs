/*
 * Records events of third-party controls by hooking reflection-found events to a provider's
 * handler methods. Subclasses register events in their constructors. AttachToControlEvents uses a
 * generator shared by every instance of the provider class to emit one forwarding method per
 * handler into a dynamic listener type that takes the event's own argument type. It then bakes
 * that type and hooks delegates of each event's real handler type, each bound to a new listener
 * that holds the provider. DetachFromControlEvents removes exactly those delegates. FindType
 * resolves type names, simple generics included, across loaded assemblies.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Reflection.Emit;
using System.Threading;
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls {
        
    public class EventHandlersList : BaseRecordingProvider {
        /// <summary>
        /// One registration. An empty args type name hooks the handler unwrapped, object_property
        /// names a control property whose value raises the event, and obj is set only in the copies
        /// kept in m_attached_delegates.
        /// </summary>
        private struct EventHandlerDescription {
            public string name;
            public Delegate handler;
            public string  event_args_type_name;
            public string  event_handler_type_name;
            public string  object_property;
            public object  obj;
        }
        
        private ArrayList m_delegates;
        private ArrayList m_attached_delegates;
        
        /// <summary>
        /// Static, so one generator per provider class is shared by all its instances and outlives
        /// them.
        /// </summary>
        static ArrayList m_handler_wrappers;
        
        public EventHandlersList(): base() {
            m_delegates = new ArrayList();
            m_attached_delegates = new ArrayList();
        }
        
        /// <summary>
        /// Finds or creates the generator keyed by the runtime class's full name plus
        /// EventListener, e.g. a name ending CheckBoxAdvRecordingProviderEventListener for the
        /// checkbox provider.
        /// </summary>
        protected EventListenerWrapperGenerator HandlerWrappers {
            get {
                if(m_handler_wrappers == null) {
                    m_handler_wrappers = new ArrayList();
                }
                
                string name = this.GetType().FullName + "EventListener";
                foreach(EventListenerWrapperGenerator wrapper in m_handler_wrappers) {
                    if(wrapper.ListenerTypeName == name) {
                        return wrapper;
                    }
                }
                
                EventListenerWrapperGenerator new_wrapper = new EventListenerWrapperGenerator(name);
                m_handler_wrappers.Add(new_wrapper);
                return new_wrapper;
            }
        }
        
        /// <summary>
        /// Defaults to System.EventArgs and System.EventHandler, so even plain events get a
        /// generated wrapper.
        /// </summary>
        public void RegisterEvent(string name, Delegate handler) {
            EventHandlerDescription descr;
            descr.name = name;
            descr.handler = handler;
            descr.event_args_type_name = "System.EventArgs";
            descr.event_handler_type_name = "System.EventHandler";
            descr.object_property = "";
            descr.obj = null;
            m_delegates.Add(descr);
        }
        
        /// <summary>
        /// An empty args type name skips wrapping, and the handler must then already match the
        /// event's delegate type.
        /// </summary>
        public void RegisterEvent(string name, Delegate handler, string event_args_type_name, string event_handler_type_name) {
            EventHandlerDescription descr;
            descr.name = name;
            descr.handler = handler;
            descr.event_args_type_name = event_args_type_name;
            descr.event_handler_type_name = event_handler_type_name;
            descr.object_property = "";
            descr.obj = null;
            m_delegates.Add(descr);
        }
        
        public void RegisterEvent(string name, Delegate handler, string event_args_type_name, string event_handler_type_name, string object_property) {
            EventHandlerDescription descr;
            descr.name = name;
            descr.handler = handler;
            descr.event_args_type_name = event_args_type_name;
            descr.event_handler_type_name = event_handler_type_name;
            descr.object_property = object_property;
            descr.obj = null;
            m_delegates.Add(descr);
        }

        /// <summary>
        /// Two passes are needed because the first WrapDelegate bakes the listener type, and
        /// CreateDelegateWrapper adds no methods after that.
        /// </summary>
        public override void AttachToControlEvents(object control) {
            foreach(EventHandlerDescription descr in m_delegates) {
                if(descr.event_args_type_name.Length > 0) {
                    HandlerWrappers.CreateDelegateWrapper(descr.handler, FindType(descr.event_args_type_name));
                }
            }
            
            foreach(EventHandlerDescription descr in m_delegates) {
                // Registered property and event names must exist on the runtime types, since the
                // lookup results are used directly.
                object obj = descr.object_property.Length == 0 ? control : control.GetType().GetProperty(descr.object_property).GetValue(control, null);
                EventHandlerDescription new_descr = descr;
                if(descr.event_args_type_name.Length > 0) {
                    new_descr.handler = HandlerWrappers.WrapDelegate(descr.handler, FindType(descr.event_args_type_name), FindType(descr.event_handler_type_name));
                }
                else {
                    new_descr.handler = descr.handler;
                }
                // Null means an args or handler type name did not resolve, so that event stays
                // unhooked and is not recorded.
                if(new_descr.handler != null) {
                    obj.GetType().GetEvent(descr.name).AddEventHandler(obj, new_descr.handler);
                    // Kept so that detaching removes the same wrapped delegate instance from the
                    // same object it was added to.
                    new_descr.obj = obj;
                    m_attached_delegates.Add(new_descr);
                }
            }
        }

        /// <summary>
        /// Removes every handler hooked so far and forgets them; the registrations stay, so the
        /// provider can be attached again.
        /// </summary>
        public override void DetachFromControlEvents() {
            foreach(EventHandlerDescription descr in m_attached_delegates) {
                descr.obj.GetType().GetEvent(descr.name).RemoveEventHandler(descr.obj, descr.handler);
            }
            m_attached_delegates.Clear();
        }
        
        /// <summary>
        /// Returns the first match among loaded assemblies, or null. A name with '&lt;' is read as
        /// Generic&lt;Arg,...&gt;. For example,
        /// "System.Collections.Generic.Dictionary`2&lt;System.String,System.Int32&gt;" splits into
        /// "System.Collections.Generic.Dictionary`2", which needs its backtick arity to be found,
        /// and two argument names, each resolved recursively.
        /// </summary>
        protected Type FindType(string typeName) {
            if(typeName.IndexOf("<") != -1) {
                int index = typeName.IndexOf('<');
                string genericTypeName = typeName.Substring(0, index);
                string[] types;
                if(typeName.IndexOf(",") != -1) {
                    int comma_count = 0;
                    int prev_pos = 0;
                    // Counts every comma in the name to size the argument array; the Dictionary
                    // example has one comma, giving two slots.
                    while((prev_pos = typeName.IndexOf(',', prev_pos)) != -1) {
                        ++comma_count;
                        ++prev_pos;
                    }
                    types = new string[comma_count + 1];
                    int start = index + 1;
                    int i = 0;
                    int end;
                    while(true) {
                        end = typeName.IndexOf(',', start);
                        // With no comma left, the argument ends at the last character, the '>': in
                        // the example the second pass takes "System.Int32" and the loop ends.
                        if(end == -1) {
                            end = typeName.Length - 1;
                        }
                        types.SetValue(typeName.Substring(start, end - start), i++);
                        if(end >= typeName.Length - 1) {
                            break;
                        }
                        start = end + 1;
                    }
                } else {
                    types = new string[1];
                    types[0] = typeName.Substring(index + 1, typeName.IndexOf('>') - index - 1);
                }
                // An unresolved generic definition gives null, while an unresolved argument leaves
                // a null in generic_types, which MakeGenericType rejects by throwing.
                Type generic = FindType(genericTypeName);
                if(generic == null) {
                    return null;
                }
                Type[] generic_types = new Type[types.Length];
                for(int i = 0; i < types.Length; i++) {
                    generic_types.SetValue(FindType(types[i]), i);
                }
                object[] args =  new object[] {generic_types};
                Type generic_type = generic.GetType();
                // A reflective call with the same effect as
                // generic.MakeGenericType(generic_types).
                MethodInfo makeGenericType = generic_type.GetMethod("MakeGenericType");
                Type result = (Type) makeGenericType.Invoke(generic, args);
                return result;
            }
            Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
            foreach(Assembly a in assemblies) {
                Type t = a.GetType(typeName);
                if(t != null) {
                    return t;
                }
            }
            return null;
        }
    }
    
    /// <summary>
    /// Builds one dynamic listener class per provider class. Its constructor stores the provider in
    /// a private object field, and each generated method forwards (sender, e) to a provider method.
    /// Methods can be added only until WrapDelegate first bakes the type.
    /// </summary>
    public class EventListenerWrapperGenerator {
        private readonly string m_listener_type_name;
        private TypeBuilder m_type_builder;
        private FieldBuilder m_record_provider_field;
        private Type m_event_listener_type;
        /// <summary>
        /// Keys are the handler method name plus the args type name, e.g.
        /// "OnClosing(Syncfusion.Windows.Forms.Tools.TabPageAdvClosingEventArgs)".
        /// </summary>
        private readonly System.Collections.Generic.HashSet<string> m_defined_methods = new System.Collections.Generic.HashSet<string>();
        
        public EventListenerWrapperGenerator(string listener_type_name) {
            m_listener_type_name = listener_type_name;
            AssemblyName assembly_name = new AssemblyName();
            assembly_name.Name = listener_type_name;
            AssemblyBuilder assembly_builder = Thread.GetDomain().DefineDynamicAssembly(assembly_name,  AssemblyBuilderAccess.Run);
            ModuleBuilder module_builder = assembly_builder.DefineDynamicModule(listener_type_name + ".dll");
            m_type_builder = module_builder.DefineType(listener_type_name, TypeAttributes.Public);
            m_record_provider_field = m_type_builder.DefineField("m_record_provider", typeof(object), FieldAttributes.Private);
            Type[] parameter_types = new Type[] { typeof(object) };
            ConstructorBuilder constructor = m_type_builder.DefineConstructor(MethodAttributes.Public, CallingConventions.Standard, parameter_types);
            ILGenerator constructor_il = constructor.GetILGenerator();
            // Constructor body: call object's constructor on this, then store the single argument
            // in m_record_provider.
            constructor_il.Emit(OpCodes.Ldarg_0);
            constructor_il.Emit(OpCodes.Call, typeof(object).GetConstructor(new Type[] {}));
            constructor_il.Emit(OpCodes.Ldarg_0);
            constructor_il.Emit(OpCodes.Ldarg_1);
            constructor_il.Emit(OpCodes.Stfld, m_record_provider_field);
            constructor_il.Emit(OpCodes.Ret);
            m_event_listener_type = null;
        }
        
        /// <summary>
        /// Defines public void Name(object, argsType), which loads the stored provider, casts it
        /// with isinst to the handler's target class, and callvirts the handler. The call sits
        /// inside a try whose catch takes and discards any exception, so handler failures do not
        /// reach the control. Skipped when the args type is unresolved or the type is already
        /// baked.
        /// </summary>
        public void CreateDelegateWrapper(Delegate read_delegate, Type event_args_type) {
            if(event_args_type == null) {
                return;
            }
            if(m_event_listener_type != null) {
                return;
            }
            // A handler registered for several events of one arguments type gets one method.
            if(!m_defined_methods.Add(read_delegate.Method.Name + "(" + event_args_type.FullName + ")")) {
                return;
            }
            Type[] parameter_types = new Type[] { typeof(object), event_args_type };
            MethodBuilder method = m_type_builder.DefineMethod(read_delegate.Method.Name, MethodAttributes.Public, typeof(void), parameter_types);
            ILGenerator generator = method.GetILGenerator();
            generator.BeginExceptionBlock();
            generator.Emit(OpCodes.Ldarg_0);
            generator.Emit(OpCodes.Ldfld, m_record_provider_field);
            generator.Emit(OpCodes.Isinst, read_delegate.Target.GetType());
            generator.Emit(OpCodes.Ldarg_1);
            generator.Emit(OpCodes.Ldarg_2);
            generator.Emit(OpCodes.Callvirt, read_delegate.Method);
            generator.BeginCatchBlock(typeof(object));
            generator.EndExceptionBlock();
            generator.Emit(OpCodes.Ret);
        }
        
        /// <summary>
        /// Bakes the type on the first call, then binds a delegate of the event's handler type to
        /// the method of the handler's name on a new listener holding the handler's target. The
        /// handler type's signature must be (object, args). Returns null when either type is
        /// unresolved.
        /// </summary>
        public Delegate WrapDelegate(Delegate read_delegate, Type event_args_type, Type event_handler_type) {
            if(event_args_type == null || event_handler_type == null) {
                return null;
            }
            if(m_event_listener_type == null) {
                m_event_listener_type = m_type_builder.CreateType();
            }
            object[] args = new object[] { read_delegate.Target };
            object event_listener = Activator.CreateInstance(m_event_listener_type, args);
            Delegate result = Delegate.CreateDelegate(event_handler_type, event_listener, read_delegate.Method.Name);
            return result;
        }
        
        public string ListenerTypeName {
            get {
                return m_listener_type_name;
            }
        }
    }
    
    /// <summary>
    /// Static lookup usable without a provider instance, as
    /// TabControlAdvRecordingProvider.OnClosing does.
    /// </summary>
    public class RecordingProviderHelpers {
        /// <summary>
        /// Same lookup as EventHandlersList.FindType for non-generic names. An assembly that throws
        /// is passed over; a name with an assembly part is resolved by the runtime.
        /// </summary>
        public static Type FindType(string TypeName) {
            Type type = null;
            AppDomain domain = AppDomain.CurrentDomain;
            Assembly[] assemblies = domain.GetAssemblies();
            foreach(Assembly assembly in assemblies) {
                try {
                    type = assembly.GetType(TypeName, false);
                } catch {
                }
                if(type != null) {
                    break;
                }
            }
            if(type == null && TypeName.IndexOf(',') != -1) {
                try {
                    type = Type.GetType(TypeName, false);
                } catch {
                }
            }
            return type;
        }
    }
}
