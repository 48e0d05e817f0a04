namespace FensaRex.TestComplete.ThirdPartyControls
{
  using System;

  using FensaRex.TestComplete.CustomControls;
  using System.Reflection;

  public class RecordingProviderHelpers
  {      
    /// <summary>
    /// Returns the first match across loaded assemblies, or null; an assembly that throws during
    /// lookup is passed over. A name with an assembly part is resolved by the runtime.
    /// </summary>
    public static Type FindType(string TypeName)
    {
      Type type = null;
      AppDomain domain = AppDomain.CurrentDomain;
      Assembly[] assemblies = domain.GetAssemblies();
      foreach (Assembly a in assemblies)
      {
        try
        {
          type = a.GetType(TypeName, false);
        }
        catch
        {
        }
        if (type != null)
        {
          break;
        }
      }
      if (type == null && TypeName.IndexOf(',') != -1)
      {
        try
        {
          type = Type.GetType(TypeName, false);
        }
        catch
        {
        }
      }

      return type;
    }
  }
}
