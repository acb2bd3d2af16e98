using System.Collections.Generic;

namespace HMI.Runtime.FDI.Services.Environment
{
    public partial class Environment
    {
        /// <summary>
        /// The information sets are the DTM's tables, which an FDI frame does not have: every key gives an empty set.
        /// </summary>
        public IDictionary<string, IDictionary<string, string>> GetInformationSet(string key)
        {
            return new Dictionary<string, IDictionary<string, string>>();
        }
    }
}
