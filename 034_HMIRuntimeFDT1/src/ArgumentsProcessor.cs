using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml.Serialization;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.FDT1.Infrastructure.XMLModel;
using MIDETRA.DTM.PrivateFunctions;

namespace HMI.Runtime.FDT1
{
    /// <summary>
    /// Argument processor 
    /// This class is intended to create arguments from the string arrays and copy them to the context
    /// </summary>
    public class ArgumentsProcessor
    {
        //NoFallback Argument Positions
        private const int InitializationNoFallbackArgsCount = 4;
        private const int InitializationNoFallbackAssemblyIndex = 0;
        private const int InitializationNoFallbackViewIndex = 1;
        private const int InitializationNoFallbackBusTypeIndex = 2;
        private const int InitializationNoFallbackHmiContractAssemblyIndex = 3;

        //WithFallback Argument Positions
        private const int InitializationWithFallbackArgsCount = 6;
        private const int InitializationWithFallbackAssemblyIndex = 2;
        private const int InitializationWithFallbackViewIndex = 3;
        private const int InitializationWithFallbackBusTypeIndex = 4;
        private const int InitializationWithFallbackHmiContractAssemblyIndex = 5;

        /// <summary>
        /// Property to get the number of arguments consumed by DTM
        /// </summary>
        public int ConsumedArgumentCount { get; private set; }


        /// <summary>
        /// Property to get Plugin Factory Assembly Name
        /// </summary>
        public string AssemblyName { get; private set; }


        /// <summary>
        /// Property to get Name of the view to be provided by the plugin
        /// </summary>
        public string ViewName { get; private set; }


        /// <summary>
        /// Property to get the bus type for the device
        /// </summary>
        public BusType BusType { get; private set; }

        /// <summary>
        /// Property to get Hmi Contract Assembly Name
        /// </summary>
        public string HmiContractAssemblyName { get; private set; }

        /// <summary>
        /// Property to get the processed plugin arguments
        /// </summary>
        public IArgument[] PluginArgs { get; private set; }


        /// <summary>
        /// Read the arguments passed by DTMLoader and fill the argument array
        /// </summary>
        /// <param name="startArguments">string arguments passed by DTMLoader</param>
        /// <param name="runningEnvironment">Environment in which the plugin runs</param>
        /// <param name="isFallback">Is fallback or not</param>
        /// <returns>true - if operation completed successfully</returns>
        public bool Initialize(IFunctionArgument[] startArguments, IAppEnvironment runningEnvironment, bool isFallback)
        {
            // An empty argument list cannot name a plugin assembly, so initialization fails at
            // once instead of indexing past the end.
            if (startArguments.Length == 0)
            {
                return false;
            }

            //if first argument is an configuration XML file
            if (Path.GetExtension(startArguments[0].Value) == ".xml")
            {
                // When the first argument ends in ".xml", every other argument is ignored and all
                // settings come from that file. The extension check is case-sensitive, so ".XML"
                // falls through to positional parsing.
                return Initialize(startArguments[0].Value, isFallback);
            }

            //If we have less arguments then needed for initialization
            if (startArguments.Length < (isFallback ? InitializationWithFallbackArgsCount : InitializationNoFallbackArgsCount))
            {
                // With fallback, two leading values come before the plugin settings, so six
                // arguments are required; without fallback, four are required.
                return false;
            }

            //Initialize all the fields
            ConsumedArgumentCount = GetInitializationArgsCount(isFallback);

            // Index layout without fallback: 0 assembly, 1 view, 2 bus type, 3 contract assembly.
            // With fallback every index shifts by two, for example the assembly moves to index 2.
            AssemblyName = startArguments[GetAssemblyNameArgIndex(isFallback)].Value;

            ViewName = startArguments[GetViewNameArgIndex(isFallback)].Value;

            //Check the bus type provided from the Loader
            int index = GetInitializationArgsCount(isFallback);
            // Everything after the leading block goes to the plugin. For example, 9 arguments with
            // fallback give 9 - 6 = 3 plugin arguments, taken from indices 6 to 8. When exactly
            // the minimum is passed, the array is empty.
            PluginArgs = new IArgument[startArguments.Length - index];
            for (int i = 0; i < PluginArgs.Length; i++)
            {
                PluginArgs[i] = new Infrastructure.Argument(startArguments[i + index], runningEnvironment);
            }

            // The integer is cast without range checking, so a number outside the enum still
            // produces a BusType value.
            BusType = (BusType)startArguments[GetBusTypeArgIndex(isFallback)].IntValue;
            HmiContractAssemblyName = startArguments[GetHmiContractAssemblyNameArgIndex(isFallback)].Value;
            return true;
        }

        /// <summary>
        /// Read the arguments passed by DTMLoader and fill the argument array
        /// </summary>
        /// <param name="startArguments">arguments passed by DTMLoader</param>
        /// <param name="isFallback">Is fallback or not</param>
        /// <returns>true - if operation completed successfully</returns>
        public bool Initialize(IArgument[] startArguments, bool isFallback)
        {
            // This mirrors the function-argument overload, but it reuses the existing IArgument
            // objects instead of wrapping them.
            if (startArguments.Length == 0)
            {
                return false;
            }

            //if first argument is an configuration XML file
            if (Path.GetExtension(startArguments[0].Value) == ".xml")
            {
                return Initialize(startArguments[0].Value, isFallback);
            }

            //If we have less arguments then needed for initialization
            if (startArguments.Length < (isFallback ? InitializationWithFallbackArgsCount : InitializationNoFallbackArgsCount))
            {
                return false;
            }

            //Initialize all the fields
            ConsumedArgumentCount = GetInitializationArgsCount(isFallback);

            AssemblyName = startArguments[GetAssemblyNameArgIndex(isFallback)].Value;

            ViewName = startArguments[GetViewNameArgIndex(isFallback)].Value;

            //Check the bus type provided from the Loader
            int index = GetInitializationArgsCount(isFallback);
            PluginArgs = new IArgument[startArguments.Length - index];
            for (int i = 0; i < PluginArgs.Length; i++)
            {
                // Elements are shared with the caller's array, not cloned.
                PluginArgs[i] = startArguments[i + index];
            }

            // If the bus value cannot be parsed, TryParse leaves it at 0, so a non-numeric value
            // becomes BusType value 0 instead of causing a failure.
            int busType = 0;
            Int32.TryParse(startArguments[GetBusTypeArgIndex(isFallback)].Value, out busType);
            BusType = (BusType)busType;
            HmiContractAssemblyName = startArguments[GetHmiContractAssemblyNameArgIndex(isFallback)].Value;
            return true;
        }

        
        /// <summary>
        /// Read the arguments from the passed configuration file and fill the argument array
        /// </summary>
        /// <param name="configurationFile">name of the configuration xml file </param>
        /// <param name="isFallback">Is fallback or not</param>
        /// <returns>true - if operation completed successfully</returns>
        private bool Initialize(string configurationFile, bool isFallback)
        {
            try
            {
                // Any failure ends in the catch below and returns false. That includes a missing
                // file, malformed XML, a list shorter than the indices used, or an unknown enum
                // name.
                List<XmlArgument> passedArguments = DeserializeFromXml<List<XmlArgument>>(configurationFile);
                

                // The XML list uses the same positional layout as the string arguments, with
                // DefaultValue standing in for the value.
                ConsumedArgumentCount = GetInitializationArgsCount(isFallback);

                AssemblyName = passedArguments[GetAssemblyNameArgIndex(isFallback)].DefaultValue;

                ViewName = passedArguments[GetViewNameArgIndex(isFallback)].DefaultValue;

                
                int index = GetInitializationArgsCount(isFallback);
                PluginArgs = new IArgument[passedArguments.Count - index];
                for (int i = index; i < passedArguments.Count; i++)
                {
                    PluginArgs[i-index] = new Infrastructure.Argument(
                                                passedArguments[i].DefaultValue,
                                                passedArguments[i].Name,
                                                passedArguments[i].Unit,
                                                passedArguments[i].CommItem
                    );
                    
                    // Read and visible are the defaults; an ArgumentType given in the XML
                    // overrides the type below.
                    PluginArgs[i-index].ArgumentType = ArgumentType.Textbox;
                    PluginArgs[i-index].DisplayValue = passedArguments[i].DefaultValue;
                    PluginArgs[i-index].IsVisible = true;

                    if (!string.IsNullOrEmpty(passedArguments[i].ArgumentType))
                    {
                        // Enum.Parse here is case-sensitive and throws on an unknown name, which
                        // makes the whole initialization return false.
                        PluginArgs[i - index].ArgumentType = (ArgumentType)Enum.Parse(typeof(ArgumentType), passedArguments[i].ArgumentType);
                    }

                }

                // Unlike the argument overloads, the bus type here is an enum name or numeric
                // string, and an invalid one is rejected.
                BusType = (BusType)Enum.Parse(typeof(BusType), passedArguments[GetBusTypeArgIndex(isFallback)].DefaultValue);
                HmiContractAssemblyName = passedArguments[GetHmiContractAssemblyNameArgIndex(isFallback)].DefaultValue;
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Get the initialization arguments dependant if the fallback values are also passed
        /// </summary>
        /// <param name="isFallback">Are fallbacks being passed</param>
        /// <returns></returns>
        private int GetInitializationArgsCount(bool isFallback)
        {
            return isFallback ? InitializationWithFallbackArgsCount : InitializationNoFallbackArgsCount;
        }

        private int GetAssemblyNameArgIndex(bool isFallback)
        {
            return isFallback ? InitializationWithFallbackAssemblyIndex : InitializationNoFallbackAssemblyIndex;
        }

        private int GetViewNameArgIndex(bool isFallback)
        {
            return isFallback ? InitializationWithFallbackViewIndex : InitializationNoFallbackViewIndex;
        }

        private int GetBusTypeArgIndex(bool isFallback)
        {
            return isFallback ? InitializationWithFallbackBusTypeIndex : InitializationNoFallbackBusTypeIndex;
        }

        private int GetHmiContractAssemblyNameArgIndex(bool isFallback)
        {
            return isFallback ? InitializationWithFallbackHmiContractAssemblyIndex : InitializationNoFallbackHmiContractAssemblyIndex;
        }

        private static void SerializeToXml<T>(T obj, string fileName)
        {
            using (FileStream fileReader = new FileStream(fileName, FileMode.Create))
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(T));
                xmlSerializer.Serialize(fileReader, obj);
            }
        }

        /// <summary>
        /// A relative path resolves against this assembly's folder, not the working directory; an
        /// absolute path passed in wins in Path.Combine.
        /// </summary>
        private static T DeserializeFromXml<T>(string xml)
        {
            XmlSerializer ser = new XmlSerializer(typeof(T));

            string fullName = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), xml);

            // An empty file returns null, and the caller then fails with an exception that is
            // caught as false.
            if (new FileInfo(fullName).Length == 0)
                return default(T);

            using (StreamReader tr = new StreamReader(fullName))
                return (T)ser.Deserialize(tr);
        }
    }
}
