/*
 * Marks which request a config data payload is carrying.
 */
using HMI.Core.Infrastructure.Enumerations;

namespace ConfigData.Business
{
    public enum ConfigDataOperation
    {
        None,
        Read,
        Write
    }
}
