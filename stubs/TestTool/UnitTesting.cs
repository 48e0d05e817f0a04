// Stand-in for the test tool's unit testing (the test tool is a host program, not rebuilt).
// It keeps the classes a program registers; when the environment variable TC_UNIT_TESTS names
// "Class.Method" entries (separated by ';' or ','), it runs them and prints one line a method.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace TestComplete
{
    public static class UnitTesting
    {
        public static readonly List<Type> Classes = new List<Type>();

        public static void AddClasses(Type[] types)
        {
            Classes.AddRange(types);
            string entries = Environment.GetEnvironmentVariable("TC_UNIT_TESTS");
            if (!string.IsNullOrEmpty(entries))
                foreach (string line in Run(entries))
                    Console.WriteLine(line);
        }

        public static List<string> Run(string entries)
        {
            var lines = new List<string>();
            foreach (string entry in entries.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string name = entry.Trim();
                int dot = name.LastIndexOf('.');
                string className = name.Substring(0, Math.Max(dot, 0));
                Type type = Classes.FirstOrDefault(t => t.Name == className || t.FullName == className);
                MethodInfo method = type?.GetMethod(name.Substring(dot + 1), BindingFlags.Public | BindingFlags.Instance, null, Type.EmptyTypes, null);
                if (method == null) { lines.Add(name + ": failed: not a registered unit test"); continue; }
                try
                {
                    method.Invoke(Activator.CreateInstance(type), null);
                    lines.Add(name + ": passed");
                }
                catch (Exception e)
                {
                    Exception cause = e is TargetInvocationException ? e.InnerException : e;
                    lines.Add(name + ": failed: " + cause.GetType().Name + ": " + cause.Message);
                }
            }
            return lines;
        }
    }
}
