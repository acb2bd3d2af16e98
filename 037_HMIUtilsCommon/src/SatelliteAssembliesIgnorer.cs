/*
 * Constructing one hooks AssemblyResolve for the current AppDomain. Failed loads whose name
 * contains ".resource" get null; any other name loads a same-named DLL beside this class's
 * assembly.
 */
using System;
using System.Linq;
using System.Reflection;
using System.IO;

namespace HMI.Utils.Common
{
    public class SatelliteAssembliesIgnorer
    {
        public SatelliteAssembliesIgnorer()
        {
             
            AppDomain.CurrentDomain.AssemblyResolve += OnAssemblyResolve;
        }
        private Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
        {
            string workFolder = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetAssembly(this.GetType()).CodeBase);
            string assemblyName = args.Name.Substring(0, args.Name.IndexOf(","));
            // CodeBase is a URI, so its "file:" prefix is removed to leave a plain path.
            workFolder = workFolder.Replace("file:\\", "");
            string dll = "";
            if (args.Name.Contains(".resource"))
            {
                return null;
            }
            dll = System.IO.Path.Combine(workFolder, assemblyName + ".dll");
            if (!File.Exists(dll))
            {
                return null;
            }
            Assembly result = Assembly.LoadFile(dll);
            return result;
        }
    }
}
