using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Core
{
    /// <summary>
    /// Holds the number converter that the runtime sets up for the plug-ins of its process.
    /// </summary>
    public static class StringToNumberConverterHelper
    {
        public static IStringToNumberConverter Converter { get; private set; }

        public static void Initialize(IStringToNumberConverter converter)
        {
            Converter = converter;
        }
    }
}
