using HMI.Core.Infrastructure.Enumerations;

namespace NE107.Business.Configuration
{
    /// <summary>
    /// Creates the configuration of a plug-in for the bus it runs on.
    /// </summary>
    public static class ConfigFactory
    {
        public static NE107Config CreateStatusConfig(BusType bus)
        {
            return new NE107Config();
        }

        /// <summary>
        /// FF maps a condition to any number of categories.
        /// </summary>
        public static MappingConfig CreateMappingConfig(BusType bus)
        {
            return new MappingConfig(bus == BusType.FoundationFieldbus);
        }
    }
}
