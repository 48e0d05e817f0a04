namespace FensaRex.TestComplete.ThirdPartyControls
{
  using System;

  using FensaRex.TestComplete.CustomControls;
  using System.Reflection;

  public class RecordingProviderHelpers
  {      
    /// <summary>
    /// Returns the first match across loaded assemblies, or null; exceptions during lookup are
    /// swallowed and also give null.
    /// </summary>
    public static Type FindType(string TypeName)
    {
      Type type = null;
      try
      {
        AppDomain domain = AppDomain.CurrentDomain;
        Assembly[] assemblies = domain.GetAssemblies();
        foreach (Assembly a in assemblies)
        {
          type = a.GetType(TypeName, false);
          if (type != null)
          {
            break;
          }
        }
      }
      catch
      {
      }

      return type;
    }
  }
}
