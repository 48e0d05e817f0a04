/*
 * Attaches registered handlers to events of a control, found by name through reflection, and
 * removes them again on detach. Each registration records an event name, a handler and the names
 * of the event's arguments type and handler delegate type. AttachToControlEvents first has a
 * shared wrapper generator emit one listener method per handler, then wraps each handler in a
 * delegate of the event's own handler type and adds it to the event. The generator builds its type
 * only once, so every wrapper method must exist before the first wrap, which is why attaching runs
 * in two passes. Attached entries keep their target object so detaching removes exactly what was
 * added.
 */
namespace FensaRex.TestComplete.ThirdPartyControls
{
  using System;
  using System.Collections;
  using System.ComponentModel;
  using System.Data;

  using FensaRex.TestComplete.CustomControls;
  using System.Windows.Forms;
  using System.Reflection;

  public class EventHandlersList : BaseRecordingProvider
  {
    // Description of event that should be processed by recording provider\action provider
    private struct EventHandlerDescription
    {
      public string name;
      public Delegate handler;
      /// <summary>
      /// An empty name skips wrapping, and the registered handler is added to the event as it is.
      /// </summary>
      public string event_args_type_name;
      public string event_handler_type_name;
      /// <summary>
      /// Name of a control property whose value owns the event; empty means the event is on the
      /// control itself.
      /// </summary>
      public string object_property;
      /// <summary>
      /// Null in registrations; set only on attached copies, to the object the handler was added
      /// to.
      /// </summary>
      public Object obj;
    }

    // array list with delegates to attach to the control
    private ArrayList m_delegates;
    // array list with delegates attached to the control
    private ArrayList m_attached_delegates;
    // array list with wrappers
    private static ArrayList m_handler_wrappers;

    /// <summary>
    /// One generator per provider class, keyed by the class's full name plus "EventListener". The
    /// static list lets all instances of a class share it, so a second instance of a provider
    /// reuses the generator and its already created type.
    /// </summary>
    protected EventListenerWrapperGenerator HandlerWrappers
    {
      get
      {
        if (m_handler_wrappers == null)
        {
          m_handler_wrappers = new ArrayList();
        }

        string listener_type_name = this.GetType().FullName + "EventListener";
        foreach (EventListenerWrapperGenerator wrapper in m_handler_wrappers)
        {
          if (wrapper.ListenerTypeName == listener_type_name)
          {
            return wrapper;
          }
        }

        EventListenerWrapperGenerator new_wrapper = new EventListenerWrapperGenerator(listener_type_name);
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
    /// Registration for plain EventHandler events, using System.EventArgs and System.EventHandler
    /// as the type names and the control itself as the event owner.
    /// </summary>
    public void RegisterEvent(string name, Delegate handler)
    {
      EventHandlerDescription event_helper;

      event_helper.name = name;
      event_helper.handler = handler;
      event_helper.event_args_type_name = "System.EventArgs";
      event_helper.event_handler_type_name = "System.EventHandler";
      event_helper.object_property = "";
      event_helper.obj = null;

      m_delegates.Add(event_helper);
    }

    public void RegisterEvent(string name, Delegate handler, string event_args_type_name, string event_handler_type_name)
    {
      EventHandlerDescription event_helper;

      event_helper.name = name;
      event_helper.handler = handler;
      event_helper.event_args_type_name = event_args_type_name;
      event_helper.event_handler_type_name = event_handler_type_name;
      event_helper.object_property = "";
      event_helper.obj = null;

      m_delegates.Add(event_helper);
    }

    /// <summary>
    /// The property named by object_property is read from the control at attach time, and its value
    /// is the object whose event is hooked.
    /// </summary>
    public void RegisterEvent(string name, Delegate handler, string event_args_type_name, string event_handler_type_name, string object_property)
    {
      EventHandlerDescription event_helper;

      event_helper.name = name;
      event_helper.handler = handler;
      event_helper.event_args_type_name = event_args_type_name;
      event_helper.event_handler_type_name = event_handler_type_name;
      event_helper.object_property = object_property;
      event_helper.obj = null;

      m_delegates.Add(event_helper);
    }

    public override void AttachToControlEvents(object control)
    {
      // first of all create needed wrappers
      foreach (EventHandlerDescription event_helper in m_delegates)
      {
        // A type name that FindType can't resolve gives null, which CreateDelegateWrapper ignores.
        if (event_helper.event_args_type_name.Length > 0)
        {
          Type event_args_type = FindType(event_helper.event_args_type_name);
          HandlerWrappers.CreateDelegateWrapper(event_helper.handler, event_args_type);
        }
      }

      // attach handlers
      foreach (EventHandlerDescription event_helper in m_delegates)
      {
        // Both branches give the event owner; GetProperty finds the property by name on the
        // control's runtime type.
        Object obj = event_helper.object_property.Length == 0
            ? control
            : control.GetType().GetProperty(event_helper.object_property).GetValue(control, null);


        // The struct is copied, so the registration keeps the unwrapped handler for a later
        // attach.
        EventHandlerDescription attached_event_helper = event_helper;

        if (event_helper.event_args_type_name.Length > 0)
        {
          Type event_args_type = FindType(event_helper.event_args_type_name);
          Type event_handler_type = FindType(event_helper.event_handler_type_name);
          attached_event_helper.handler = HandlerWrappers.WrapDelegate(event_helper.handler, event_args_type, event_handler_type);
        }
        else
        {
          attached_event_helper.handler = event_helper.handler;
        }

        // WrapDelegate returns null when a type name doesn't resolve, and that event is then
        // skipped without error.
        if (attached_event_helper.handler != null)
        {
          EventInfo event_info = obj.GetType().GetEvent(event_helper.name);
          event_info.AddEventHandler(obj, attached_event_helper.handler);
          // Stored so detach removes the handler from this object rather than reading the property
          // again.
          attached_event_helper.obj = obj;
          m_attached_delegates.Add(attached_event_helper);
        }
      }
    }

    public override void DetachFromControlEvents()
    {
      foreach (EventHandlerDescription event_helper in m_attached_delegates)
      {
        EventInfo event_info = event_helper.obj.GetType().GetEvent(event_helper.name);
        event_info.RemoveEventHandler(event_helper.obj, event_helper.handler);
      }
      // The attached entries are forgotten; the registrations stay for another attach.
      m_attached_delegates.Clear();
    }

    /// <summary>
    /// Resolves a type name against loaded assemblies and handles a generic form written as
    /// Name`N&lt;Arg1,Arg2&gt;. The part before '&lt;' is resolved, each argument is resolved
    /// recursively, and MakeGenericType closes the type.
    /// </summary>
    protected Type FindType(string typeName)
    {
      if (typeName.IndexOf("<") != -1) // generic type
      {
        int generic_part_start = typeName.IndexOf('<');

        string nonGenericPart = typeName.Substring(0, generic_part_start);
        string[] genericPart;
        // For "X`2<A,B>" one comma gives typeCount 1 and an array of 2. The loop takes "A" from
        // after '<' up to the comma, then "B" from after the comma up to the last character, which
        // is taken to be '>'.
        if (typeName.IndexOf(",") != -1) // multiple generic parameters
        {
          int typeCount = 0;
          int pos = 0;
          while ((pos = typeName.IndexOf(',', pos)) != -1)
          {
            typeCount++;
            pos++;
          }
          genericPart = new string[typeCount + 1];

          int start = generic_part_start + 1;
          int last = 0;
          int end;
          while (true)
          {
            end = typeName.IndexOf(',', start);
            if (end == -1)
            {
              end = typeName.Length - 1;
            }
            genericPart.SetValue(typeName.Substring(start, end - start), last++);
            if (end >= typeName.Length - 1)
            {
              break;
            }
            start = end + 1;
          }
        }
        else
        {
          genericPart = new string[1];
          // One argument: the text between '<' and the first '>'.
          genericPart[0] = typeName.Substring(generic_part_start + 1, typeName.IndexOf('>') - generic_part_start - 1);
        }

        Type targetType = FindType(nonGenericPart);
        if (targetType == null)
        {
          return null;
        }
        Type[] genericParameters = new Type[genericPart.Length];
        for (int j = 0; j < genericPart.Length; ++j)
        {
          genericParameters.SetValue(FindType(genericPart[j]), j);
        }
        object[] parameters = new object[1];
        parameters[0] = genericParameters;

        // targetType.GetType() is the runtime type of the Type object, so the call invokes
        // MakeGenericType on targetType with the argument array.
        Type targetGenericType = targetType.GetType();
        MethodInfo method = targetGenericType.GetMethod("MakeGenericType");
        Type generic_type = (Type)method.Invoke(targetType, parameters);
        return generic_type;
      }


      Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
      foreach (Assembly a in assemblies)
      {
        // The first assembly that knows the name wins.
        Type t = a.GetType(typeName);
        if (t != null)
        {
          return t;
        }
      }
      return null;
    }
  }
}
