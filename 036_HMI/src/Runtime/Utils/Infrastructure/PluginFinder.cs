/*
 * Finds and instantiates plugin types. FindPluginInterface loads the plugin assembly, from a file
 * under the application path when its name contains ".dll" and by assembly name otherwise. It
 * returns the first type whose full name contains the requested name and which implements IPlugin
 * or an interface that IPlugin extends, and throws ArgumentException when there is none.
 * CreatePluginControl builds an instance of such a type through its parameterless constructor and
 * returns it as IUIPlugin, or null on failure.
 */
using System;
using System.IO;
using System.Reflection;

using HMI.Core;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.Utils.Infrastructure
{
    public static class PluginFinder
    {
        public static Type FindPluginInterface(IPluginIdentifier pluginIdentifier)
        {
            string assemblyName = pluginIdentifier.PluginAssemblyName;
            string interfaceName = pluginIdentifier.PluginInterfaceName;

            Assembly searchAssembly;

            if (assemblyName.Contains(".dll"))
            {
                // Load errors from either branch, such as a missing file, happen before the try
                // below and reach the caller.
                searchAssembly = Assembly.LoadFrom(Path.Combine(pluginIdentifier.Context.Environment.AppPath, assemblyName));
            }
            else
            {
                searchAssembly = Assembly.Load(assemblyName);
            }
            Type pluginInterface = null;

            try
            {
                foreach (Type fileType in searchAssembly.GetTypes())
                {
                    // This is a substring test, so "Foo" also matches "My.FooBar"; the first type
                    // in GetTypes order that also passes the interface check wins.
                    if (fileType.FullName.Contains(interfaceName))
                    {
                        foreach (Type interfaceType in fileType.GetInterfaces())
                        {
                            // True when interfaceType is IPlugin itself or an interface that
                            // IPlugin inherits.
                            if (interfaceType.IsAssignableFrom(typeof(IPlugin)))
                            {
                                pluginInterface = fileType;
                                break;
                            }
                        }

                        if (pluginInterface != null)
                        {
                            break;
                        }
                    }
                }
            }
            catch (ReflectionTypeLoadException ex)
            {
                string newLine = Environment.NewLine;
                // here we log what exception are thrown in loaderExceptions
                foreach (Exception exception in ex.LoaderExceptions)
                {
                    // Loader failures are only logged at debug level; the result stays null, so
                    // the ArgumentException below follows.
                    Logger.Debug(string.Format("{0}{1}{2}{3}{4}{5}", exception.Data, newLine, exception.Source, newLine, exception.Message, newLine));
                }
            }

            if (pluginInterface == null)
            {
                throw new ArgumentException("Requested type(" + interfaceName + ") not found or type does not implement IPlugin.");
            }

            return pluginInterface;
        }

        public static IUIPlugin CreatePluginControl(Type requestedType)
        {
            IUIPlugin pluginControl = null;

            try
            {
                if (requestedType != null)
                {
                    // With BindingFlags.CreateInstance and null arguments, InvokeMember calls the
                    // type's parameterless constructor. A type that is not an IUIPlugin makes the
                    // cast throw, which is logged, and null is returned.
                    pluginControl = (IUIPlugin)requestedType.InvokeMember(
                        "UserControl1", BindingFlags.CreateInstance,
                        null, null, null);
                }
            }
            catch (Exception exc)
            {
                Logger.Error("<--!!!-->CreatePluginControl ", exc);
            }

            return pluginControl;
        }

        /// <summary>
        /// Searches the interface filter.
        /// </summary>
        /// <param name="typeObj">The type object.</param>
        /// <param name="criteriaObj">The criteria object.</param>
        /// <returns></returns>
        private static bool InterfaceFilter(Type typeObj, object criteriaObj)
        {           
            // Compares the simple type name, without its namespace, to the criteria's string form.
            return typeObj.Name == criteriaObj.ToString();          
        }

    }
}
