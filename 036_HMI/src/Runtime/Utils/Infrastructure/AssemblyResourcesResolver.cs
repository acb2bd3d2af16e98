using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace HMI.Runtime.Utils.Infrastructure
{
    /// <summary>
    /// Gives the text tables (embedded *.xml resources) of an assembly.
    /// </summary>
    public static class AssemblyResourcesResolver
    {
        /// <summary>
        /// The assembly is taken from those already loaded, else loaded by name.
        /// </summary>
        public static List<Stream> GetAssemblyStreamResources(string assemblyName)
        {
            Assembly assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == assemblyName)
                ?? Assembly.Load(assemblyName);

            return assembly.GetManifestResourceNames()
                .Where(name => name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase))
                .Select(name => assembly.GetManifestResourceStream(name))
                .ToList();
        }
    }
}
