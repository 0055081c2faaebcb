using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace belnetor.Shared.Tools
{
    public static class ReflectionHelper
    {
        /// <summary>
        /// Creates an instance of the type named by the key "Assembly, Full.Type.Name" (assembly first,
        /// as the scheduler's handler catalogue writes it). An assembly already loaded is used,
        /// else it is loaded by name.
        /// </summary>
        public static object Create(string key)
        {
            if (string.IsNullOrWhiteSpace(key)) throw new ArgumentNullException("key");
            var parts = key.Split(new[] { ',' }, 2);
            if (parts.Length < 2) throw new ArgumentException("'" + key + "' is no 'Assembly, Type' key.");
            string assemblyName = parts[0].Trim(), typeName = parts[1].Trim();
            var assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == assemblyName)
                ?? Assembly.Load(assemblyName);
            return Activator.CreateInstance(assembly.GetType(typeName, true));
        }

        /// <summary>
        /// Loads the assemblies in the folder whose file name fits the pattern (e.g.
        /// "*GeplanteAufgaben*.dll"); a missing folder gives none, a file that is no assembly is skipped.
        /// </summary>
        public static IEnumerable<Assembly> GetAssemblies(string path, string searchPattern)
        {
            var assemblies = new List<Assembly>();
            if (!Directory.Exists(path)) return assemblies;
            foreach (var file in Directory.GetFiles(path, searchPattern))
            {
                try
                {
                    assemblies.Add(Assembly.LoadFrom(file));
                }
                catch (BadImageFormatException)
                {
                }
            }
            return assemblies;
        }
    }
}
