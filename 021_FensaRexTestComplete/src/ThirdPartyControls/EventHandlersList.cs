/*
 * Attaches recording handlers to a control's events by reflection, routing each one through a
 * listener class generated at run time. Subclasses call RegisterEvent in their constructors to
 * queue an event name, a handler and the names of the event's argument and delegate types.
 * AttachToControlEvents then has the per-class EventListenerWrapperGenerator emit a forwarding
 * method for each handler, creates that type, and subscribes a delegate of the real event type
 * bound to a fresh listener instance that calls back into the provider. DetachFromControlEvents
 * unsubscribes whatever the last attach recorded, and FindType resolves type names across the
 * assemblies loaded in the current domain.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Reflection.Emit;
using System.Threading;

using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls
{
  public class EventHandlersList : BaseRecordingProvider
  {
    /// <summary>
    /// Registrations in the order RegisterEvent added them; entries are EventHandlerDescription
    /// structs, so reading them yields copies.
    /// </summary>
    private ArrayList m_delegates;
    /// <summary>
    /// Only the registrations actually subscribed, each holding the wrapped delegate and the object
    /// it was added to, so detaching removes exactly those delegates from exactly those objects.
    /// </summary>
    private ArrayList m_attached_delegates;

    /// <summary>
    /// Shared by every EventHandlersList subclass and created on first use; it holds one generator
    /// per concrete provider class.
    /// </summary>
    private static ArrayList m_handler_wrappers = null;

    /// <summary>
    /// Scans the shared list for a generator whose ListenerTypeName matches this object's class,
    /// creating and caching one on a miss, so all instances of one provider class share a single
    /// generator and thus a single generated listener type.
    /// </summary>
    protected EventListenerWrapperGenerator HandlerWrappers
    {
      get
      {
        if (m_handler_wrappers == null)
        {
          m_handler_wrappers = new ArrayList();
        }

        // For UltraButtonRecordingProvider this gives
        // "FensaRex.TestComplete.ThirdPartyControls.InfragisticsControlsSupport.UltraButtonRecordingProviderEventListener",
        // which also names the dynamic assembly and type.
        string listener_type_name = this.GetType().FullName + "EventListener";

        foreach (EventListenerWrapperGenerator wrapper in m_handler_wrappers)
        {
          if (wrapper.ListenerTypeName == listener_type_name)
          {
            return wrapper;
          }
        }

        EventListenerWrapperGenerator new_wrapper = 
          new EventListenerWrapperGenerator(listener_type_name);
        m_handler_wrappers.Add(new_wrapper);

        return new_wrapper;
      }
    }

    public EventHandlersList() 
    {
        m_delegates = new ArrayList();
        m_attached_delegates = new ArrayList();
    }

    /// <summary>
    /// Uses System.EventArgs and System.EventHandler as the type names, so even plain events go
    /// through a generated wrapper; name must match a public event on the target.
    /// </summary>
    public void RegisterEvent(string name, Delegate handler)
    {
      EventHandlerDescription event_desc;
      event_desc.name = name;
      event_desc.handler = handler;
      event_desc.event_args_type_name = "System.EventArgs";
      event_desc.event_handler_type_name = "System.EventHandler";
      event_desc.object_property = "";
      event_desc.obj = null;
      m_delegates.Add(event_desc);
    }

    /// <summary>
    /// Both names are resolved later by FindType; if either resolves to null, WrapDelegate returns
    /// null and this event is left unsubscribed.
    /// </summary>
    public void RegisterEvent(string name, Delegate handler, 
      string event_args_type_name, string event_handler_type_name)
    {
      EventHandlerDescription event_desc;
      event_desc.name = name;
      event_desc.handler = handler;
      event_desc.event_args_type_name = event_args_type_name;
      event_desc.event_handler_type_name = event_handler_type_name;
      event_desc.object_property = "";
      event_desc.obj = null;
      m_delegates.Add(event_desc);
    }

    /// <summary>
    /// object_property names a property of the control whose value, rather than the control itself,
    /// raises the event; the other overloads leave it empty, meaning the control.
    /// </summary>
    public void RegisterEvent(string name, Delegate handler, 
      string event_args_type_name, string event_handler_type_name, 
      string object_property)
    {
      EventHandlerDescription event_desc;
      event_desc.name = name;
      event_desc.handler = handler;
      event_desc.event_args_type_name = event_args_type_name;
      event_desc.event_handler_type_name = event_handler_type_name;
      event_desc.object_property = object_property;
      event_desc.obj = null;
      m_delegates.Add(event_desc);
    }

    /// <summary>
    /// Runs in two passes because methods can be added to the generator only until its type is
    /// created: the first pass defines a wrapper for every registration, and the second creates the
    /// type on its first WrapDelegate call and subscribes. Merging the passes would leave later
    /// handlers with no generated method to bind to.
    /// </summary>
    public override void AttachToControlEvents(object control)
    {
      foreach (EventHandlerDescription event_desc in m_delegates)
      {
        // An empty argument type name skips wrapping; such a handler is subscribed as given in the
        // second pass.
        if (event_desc.event_args_type_name.Length > 0)
        {
          HandlerWrappers.CreateDelegateWrapper(event_desc.handler, 
            FindType(event_desc.event_args_type_name));
        }
      }

      foreach (EventHandlerDescription event_desc in m_delegates)
      {
        // A property name the control lacks makes GetProperty return null and the chained GetValue
        // throw; a property that exists but holds null just skips this registration below.
        object target_object = event_desc.object_property.Length == 0
          ? control : 
            control.GetType().GetProperty(event_desc.object_property)
              .GetValue(control, null);

        if (null == target_object) 
        {
          continue;
        }

        // EventHandlerDescription is a struct, so this is a copy; replacing its handler leaves the
        // m_delegates entry holding the original, which a later attach wraps again.
        EventHandlerDescription attached_desc = event_desc;

        if (event_desc.event_args_type_name.Length > 0)
        {
          attached_desc.handler = HandlerWrappers.WrapDelegate(event_desc.handler,
            FindType(event_desc.event_args_type_name), 
            FindType(event_desc.event_handler_type_name));
        }
        else
        {
          attached_desc.handler = event_desc.handler;
        }

        // A null delegate means an argument or delegate type name did not resolve, and the event
        // is skipped rather than subscribed.
        if (attached_desc.handler != null)
        {
          // GetEvent returns null for an event name the target lacks, and the chained
          // AddEventHandler then throws, so registered names must match exactly.
          target_object.GetType().GetEvent(event_desc.name)
            .AddEventHandler(target_object, attached_desc.handler);
          // The target is stored because it may be a property value rather than the control, and
          // removal must use the same object.
          attached_desc.obj = target_object;
          m_attached_delegates.Add(attached_desc);
        }
      }
    }

    /// <summary>
    /// Removes each recorded delegate from the object it was added to, then empties the list, so a
    /// second call does nothing.
    /// </summary>
    public override void DetachFromControlEvents()
    {
      foreach (EventHandlerDescription attached_desc in m_attached_delegates)
      {
        attached_desc.obj.GetType().GetEvent(attached_desc.name)
          .RemoveEventHandler(attached_desc.obj, attached_desc.handler);
      }

      m_attached_delegates.Clear();
    }

    /// <summary>
    /// Resolves a name written with one level of generic syntax, Base&lt;Arg1,Arg2&gt;, by
    /// resolving each part separately; a plain name is looked up in each assembly loaded in the
    /// current AppDomain, the first match winning, with null when none has it.
    /// </summary>
    protected Type FindType(string typeName)
    {
      if (typeName.IndexOf("<") != -1)
      {
        int start_index_of_generic = typeName.IndexOf('<');
        string generic_typeName = typeName.Substring(0, start_index_of_generic);

        string[] generic_arguments;
        if (typeName.IndexOf(",") != -1)
        {
          // Argument count is the number of commas anywhere in the name plus one, e.g. X<A,B> has
          // one comma and so two arguments.
          int arguments_count = 1;
          int current_counted_index = 0;
          while ((current_counted_index = typeName.IndexOf(',', 
            current_counted_index)) != -1)
          {
            arguments_count++;
            current_counted_index++;
          }

          generic_arguments = new string[arguments_count];

          int current_index = start_index_of_generic + 1;
          int argument_index = 0;
          // Trace for X<A,B>: current_index starts just after '<'; the first comma ends "A"; then
          // no comma remains, so name_end becomes the index of the final '>' and "B" is taken;
          // name_end then equals Length - 1 and the loop stops. Pieces are cut verbatim, so a
          // space after a comma stays in the next argument.
          for (;;)
          {
            int name_end = typeName.IndexOf(',', current_index);
            if (name_end == -1)
            {
              name_end = typeName.Length - 1;
            }

            generic_arguments.SetValue(
              typeName.Substring(current_index, name_end - current_index), 
              argument_index++);

            if (name_end >= typeName.Length - 1)
            {
              break;
            }

            current_index = name_end + 1;
          }
        }
        else
        {
          // With one argument it is the text between '<' and the first '>', e.g. "A" from X<A>.
          generic_arguments = new string[1];
          generic_arguments[0] = typeName.Substring(
            start_index_of_generic + 1, 
            typeName.IndexOf('>') - start_index_of_generic - 1);
        }

        // The base name is resolved by recursion; if no loaded assembly knows it, the whole name
        // yields null.
        Type generic_type = FindType(generic_typeName);
        if (generic_type == null)
        {
          return null;
        }

        Type[] generic_parameters = 
          new Type[generic_arguments.Length];
        for (int i = 0; i < generic_arguments.Length; i++)
        {
          generic_parameters.SetValue(
            FindType(generic_arguments[i]), i);
        }

        // MakeGenericType takes a Type[]; wrapping that array in an object[] makes Invoke pass it
        // as the method's single argument.
        object[] parameters = new object[] { generic_parameters };

        // Calls MakeGenericType on the resolved base type through reflection, producing the closed
        // type from the resolved arguments.
        Type runtimeType = generic_type.GetType();
        MethodInfo MakeGenericTypeMethod = runtimeType.GetMethod(
          "MakeGenericType");
        Type closedType = (Type)MakeGenericTypeMethod.Invoke(
          generic_type, parameters);

        return closedType;
      }

      Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
      foreach (Assembly assembly in assemblies)
      {
        Type type = assembly.GetType(typeName);
        if (type != null)
        {
          return type;
        }
      }
      return null;
    }

    /// <summary>
    /// One registration; obj stays null in m_delegates entries and is filled only in the copies
    /// kept in m_attached_delegates.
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
  }

  /// <summary>
  /// Builds one dynamic listener type per provider class. Its constructor stores the provider
  /// object in a private field, and each method added by CreateDelegateWrapper takes (object, args)
  /// and forwards them to a handler method on that provider. Methods can be added only until
  /// WrapDelegate creates the type.
  /// </summary>
  public class EventListenerWrapperGenerator
  {
    private TypeBuilder m_type_builder;
    private FieldBuilder m_record_provider_field;
    private Type m_event_listener_type;
    private readonly System.Collections.Generic.HashSet<string> m_defined_methods = new System.Collections.Generic.HashSet<string>();

    private readonly string m_listener_type_name;
    public string ListenerTypeName
    {
      get
      {
        return m_listener_type_name;
      }
    }

    public EventListenerWrapperGenerator(string listener_type_name)
    {
      m_listener_type_name = listener_type_name;

      // The dynamic assembly is Run-only, so it exists in memory only; its name, module name and
      // type name all derive from listener_type_name.
      AssemblyName assembly_name = new AssemblyName();
      assembly_name.Name = listener_type_name;

      AssemblyBuilder assembly_builder = Thread.GetDomain().
        DefineDynamicAssembly(assembly_name, AssemblyBuilderAccess.Run);

      ModuleBuilder module_builder = assembly_builder.DefineDynamicModule(
        listener_type_name + ".dll");  

      m_type_builder = module_builder.DefineType(listener_type_name, 
        TypeAttributes.Public);

      // Typed object so the same layout fits any provider; each emitted method casts it back with
      // isinst before calling.
      m_record_provider_field = m_type_builder.DefineField(
        "m_record_provider", typeof(object), FieldAttributes.Private);

      ConstructorBuilder constructor_builder = 
        m_type_builder.DefineConstructor(
          MethodAttributes.Public,
          CallingConventions.Standard, 
          new Type[] { typeof(object) });

      ILGenerator constructor_module = constructor_builder.GetILGenerator();

      // Emitted constructor: call Object's constructor on this, then store the single argument
      // into m_record_provider.
      constructor_module.Emit(OpCodes.Ldarg_0);      
      constructor_module.Emit(OpCodes.Call, typeof(Object).GetConstructor(new Type[0]));
      constructor_module.Emit(OpCodes.Ldarg_0);
      constructor_module.Emit(OpCodes.Ldarg_1);
      constructor_module.Emit(OpCodes.Stfld, m_record_provider_field);
      constructor_module.Emit(OpCodes.Ret);

      // Stays null until WrapDelegate creates the type; while it is null, CreateDelegateWrapper
      // may still add methods.
      m_event_listener_type = null;
    }

    /// <summary>
    /// Adds one public void method named after the handler's method and taking (object,
    /// event_args_type). It returns without change when the args type is unresolved, when the type
    /// has already been created, or when that name and args type were already defined. Handlers
    /// sharing a name but differing in args type become overloads, and WrapDelegate's by-name
    /// binding picks the one matching the delegate type.
    /// </summary>
    public void CreateDelegateWrapper(Delegate read_delegate, Type event_args_type)
    {
      if (event_args_type == null)
      {
        return;
      }

      if (m_event_listener_type != null) 
      {
        return;
      }      

      // A handler registered for several events of one arguments type gets one method.
      if (!m_defined_methods.Add(read_delegate.Method.Name + "(" + event_args_type.FullName + ")"))
      {
        return;
      }

        MethodBuilder method_builder = m_type_builder.DefineMethod(
          read_delegate.Method.Name, 
          MethodAttributes.Public, 
          typeof(void), 
          new Type[] { typeof(object), event_args_type});      

        ILGenerator method_module = method_builder.GetILGenerator();

        // The emitted body is in effect try { ((ProviderType)m_record_provider).Handler(sender,
        // e); } catch { }, so an exception from a handler stays inside the wrapper and does not
        // propagate to the code raising the event.
        method_module.BeginExceptionBlock();   

          method_module.Emit(OpCodes.Ldarg_0);
          method_module.Emit(OpCodes.Ldfld, m_record_provider_field);
          // The cast type comes from the handler's Target, so Target must be non-null, meaning
          // handlers must be instance methods; the event's specific args object is passed where
          // the handler declares EventArgs.
          method_module.Emit(OpCodes.Isinst, read_delegate.Target.GetType()); 
          method_module.Emit(OpCodes.Ldarg_1);
          method_module.Emit(OpCodes.Ldarg_2);
          method_module.Emit(OpCodes.Callvirt, read_delegate.Method);          

        // Catching System.Object catches every thrown object, including ones that do not derive
        // from Exception.
        method_module.BeginCatchBlock(typeof(Object));
        method_module.EndExceptionBlock();

        method_module.Emit(OpCodes.Ret);
    }

    /// <summary>
    /// Returns null when either type is unresolved. Otherwise it creates the listener type on the
    /// first call, makes a new listener holding the handler's target, and binds a delegate of
    /// event_handler_type to the listener method with the handler's name. Each call makes a
    /// separate listener instance.
    /// </summary>
    public Delegate WrapDelegate(Delegate read_delegate, Type event_args_type, Type event_handler_type)
    {
      if ((event_args_type == null) || (event_handler_type == null))
      {
        return null;
      }

         if (m_event_listener_type == null) 
          {
            // Once created, the type accepts no more methods, so every CreateDelegateWrapper call
            // for this generator must come before this point.
            m_event_listener_type = m_type_builder.CreateType();
          }    

            object listener = Activator.CreateInstance(m_event_listener_type, 
                new object[]
                {
                  read_delegate.Target
                });

            return Delegate.CreateDelegate(event_handler_type, 
              listener, read_delegate.Method.Name);
    }

  }

    /// <summary>
    /// Resolves non-generic names only. An assembly that throws is passed over; a name with an
    /// assembly part is resolved by the runtime.
    /// </summary>
    public class RecordingProviderHelpers
    {
        /// <summary>
        /// Walks the loaded assemblies in the order GetAssemblies returns them and stops at the
        /// first hit; each lookup error is caught and treated as no match for that assembly.
        /// </summary>
        public static Type FindType(string TypeName)
        {
            Type t = null;
            AppDomain currentDomain = AppDomain.CurrentDomain;
            Assembly[] assemblies = currentDomain.GetAssemblies();
            foreach (Assembly a in assemblies)
            {
                try
                {
                    t = a.GetType(TypeName, false);
                }
                catch
                {
                }
                if (t != null)
                {
                    break;
                }
            }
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
