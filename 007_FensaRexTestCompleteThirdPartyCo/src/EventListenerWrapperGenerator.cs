/*
 * Builds a public class at run time whose methods forward event calls to a handler on a stored
 * object. The constructor defines the class with an object field and a one-argument constructor
 * that fills it. CreateDelegateWrapper adds one method per handler and arguments type, and the
 * first WrapDelegate call creates the type, after which no methods are added. WrapDelegate then
 * makes an instance holding the handler's target and binds a delegate of the requested handler
 * type to the method named like the handler.
 */
using System;
using System.Reflection;
using System.Threading;

namespace FensaRex.TestComplete.ThirdPartyControls
{
  using System.Reflection.Emit;

  public class EventListenerWrapperGenerator
  {
    private TypeBuilder m_type_builder;
    private FieldBuilder m_record_provider_field;
    private Type m_event_listener_type;
    /// <summary>
    /// Keys are "method(argsTypeFullName)", one per emitted method.
    /// </summary>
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

      // create dynamic assembly
      AssemblyName assembly_name = new AssemblyName();
      assembly_name.Name = listener_type_name;
      // Run access only: the assembly exists in memory and is not saved.
      AssemblyBuilder assembly_builder = Thread.GetDomain().DefineDynamicAssembly(assembly_name,
                              AssemblyBuilderAccess.Run);
      ModuleBuilder module_builder = assembly_builder.DefineDynamicModule(listener_type_name + ".dll");

      m_type_builder = module_builder.DefineType(m_listener_type_name, TypeAttributes.Public);
      m_record_provider_field = m_type_builder.DefineField("m_record_provider", typeof(object), FieldAttributes.Private);

      // define constructor that accepts record provider as input parameter
      Type[] constructor_parameter_types = new Type[1];
      constructor_parameter_types[0] = typeof(object);
      ConstructorBuilder constructor_builder = m_type_builder.DefineConstructor(MethodAttributes.Public,
                                      CallingConventions.Standard,
                                      constructor_parameter_types);
      ILGenerator constructor_code = constructor_builder.GetILGenerator();
      // Calls the base object constructor, then stores the single argument in m_record_provider.
      constructor_code.Emit(OpCodes.Ldarg_0);
      constructor_code.Emit(OpCodes.Call, typeof(object).GetConstructor(new Type[0]));
      constructor_code.Emit(OpCodes.Ldarg_0);
      constructor_code.Emit(OpCodes.Ldarg_1);
      constructor_code.Emit(OpCodes.Stfld, m_record_provider_field);
      constructor_code.Emit(OpCodes.Ret);

      m_event_listener_type = null;
    }

    public void CreateDelegateWrapper(Delegate read_delegate, Type event_args_type)
    {
      if (event_args_type == null)
      {
        return;
      }

      // we can't create methods after type was created and we can't re-create type
      if (m_event_listener_type != null)
      {
        return;
      }

      // A handler registered for several events of one arguments type gets one method.
      if (!m_defined_methods.Add(read_delegate.Method.Name + "(" + event_args_type.FullName + ")"))
      {
        return;
      }

      // create method that provides access to the recording provider
      Type[] method_parameter_types = new Type[2];
      method_parameter_types[0] = typeof(object);
      method_parameter_types[1] = event_args_type;

      // The method takes the handler's name but the event's real arguments type, so a delegate
      // such as EventHandler<SelectionChangedEventArgs> can bind to it.
      MethodBuilder method_builder = m_type_builder.DefineMethod(read_delegate.Method.Name, MethodAttributes.Public, typeof(void), method_parameter_types);
      ILGenerator method_code = method_builder.GetILGenerator();

      method_code.BeginExceptionBlock();
      method_code.Emit(OpCodes.Ldarg_0);
      method_code.Emit(OpCodes.Ldfld, m_record_provider_field);
      // Isinst casts the stored object to the handler target's type, giving null if it isn't one;
      // sender and arguments then follow as call arguments.
      method_code.Emit(OpCodes.Isinst, read_delegate.Target.GetType());
      method_code.Emit(OpCodes.Ldarg_1);
      method_code.Emit(OpCodes.Ldarg_2);
      method_code.Emit(OpCodes.Callvirt, read_delegate.Method);

      // Catching object discards any exception from the handler, so it does not reach the code
      // raising the event.
      method_code.BeginCatchBlock(typeof(object));
      method_code.EndExceptionBlock();

      method_code.Emit(OpCodes.Ret);
    }

    public Delegate WrapDelegate(Delegate read_delegate, Type event_args_type, Type event_handler_type)
    {
      if (event_args_type == null || event_handler_type == null)
      {
        return null;
      }

      if (m_event_listener_type == null)
      {
        // Creating the type ends method definition; CreateDelegateWrapper returns early from here
        // on.
        m_event_listener_type = m_type_builder.CreateType();
      }

      // create instance of this type
      object[] constructor_parameters = new object[1];
      constructor_parameters[0] = read_delegate.Target;
      Object obj = Activator.CreateInstance(m_event_listener_type, constructor_parameters);
      // try to create delegate of the type that want it
      Delegate new_delegate = Delegate.CreateDelegate(event_handler_type, obj, read_delegate.Method.Name);

      return new_delegate;
    }
  }
}
