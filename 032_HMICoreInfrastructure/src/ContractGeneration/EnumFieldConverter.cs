using System.Globalization;

namespace HMI.Core.Infrastructure.ContractGeneration
{
    /// <summary>
    /// Converts a field of an information set entry from its text to T, culture independent;
    /// a bool may also be given as a number (0 is false).
    /// </summary>
    public static class EnumFieldConverter<T>
    {
        public static T Convert(string value)
        {
            if (typeof(T) == typeof(bool) && int.TryParse(value, out int number))
            {
                return (T)(object)(number != 0);
            }

            return (T)System.Convert.ChangeType(value, typeof(T), CultureInfo.InvariantCulture);
        }
    }
}
