using System.Collections.Generic;
using HMI.Core.Infrastructure;
using MIDETRA.DTM.PrivateFunctions;

namespace HMI.Runtime.FDT1.Infrastructure
{
    /// <summary>
    /// A plug-in argument made from a DTM function argument (or from an entry of an XML argument
    /// file). Its value is a copy: a change reaches the DTM only through the data-model backend.
    /// </summary>
    public class Argument : ArgumentBase
    {
        /// <summary>
        /// The display list entries have the form "&lt;code&gt;:&lt;text&gt;"; each becomes an entry
        /// (text, code) of ValuesDictionary, keyed by the code.
        /// </summary>
        public Argument(IFunctionArgument functionArgument, IAppEnvironment environment)
            : base(functionArgument.CommunicationItem, functionArgument.DefaultValue)
        {
            Id = functionArgument.ID;
            Label = functionArgument.Name;
            Value = functionArgument.Value;
            Unit = functionArgument.Unit;
            var values = new Dictionary<string, KeyValuePair<string, string>>();
            foreach (string entry in functionArgument.RawDisplayList)
            {
                string[] parts = entry.Split(new[] { ':' }, 2);
                values[parts[0]] = new KeyValuePair<string, string>(parts[1], parts[0]);
            }
            ValuesDictionary = values;
        }

        public Argument(string defaultValue, string name, string unit, string communicationItem)
            : base(communicationItem, defaultValue)
        {
            Id = name;
            Label = name;
            Unit = unit;
        }
    }
}
