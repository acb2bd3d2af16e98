using ConversionPlugin.Contract;
using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.Business
{
    /// <summary>
    /// Raised so the presentation layer can reload texts from the text table.
    /// </summary>
    public delegate void LanguageChangedDelegate();

    /// <summary>
    /// External interface for powerpacks general class.
    /// </summary>
    /// <remarks>
    /// This class provides methods and events to access the powerpacks from the presentation layer.
    /// </remarks>
    public interface IBusiness
    {
        event LanguageChangedDelegate LanguageChanged;
        /// <summary>
        /// The multilanguage text table.
        /// </summary>
        ITextTable TextTable { get; }

        /// <summary>
        /// The contract of the plugin.
        /// </summary>
        IBaseHmiContract Contract { get; }

        /// <summary>
        /// Retreives the file name to export. File name includes appropriate file extension.
        /// </summary>
        /// <returns>The file name to export.</returns>
        string GetExportFileName();

        /// <summary>
        /// Access to table object.
        /// </summary>
        ITable Table { get; }

        /// <summary>
        /// Access to device object.
        /// </summary>
        IDevice Device { get; }
    }
}
