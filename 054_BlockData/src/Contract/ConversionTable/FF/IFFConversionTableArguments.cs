using System.Collections.Generic;
using Conversion.Contract.LevelDevice.FF;
using HMI.Core.Infrastructure.Interfaces;
using Utils.Communication;

namespace BlockData.Contract.ConversionTable.FF
{
    /// <summary>
    /// The FF conversion table as the HMI contract hands it in.
    /// </summary>
    public interface IFFConversionTableArguments : IServiceArguments, IHmiContract
    {
        /// <summary>
        /// Renew command of each table type.
        /// </summary>
        IDictionary<LevelFFConversionType, RenewTypeInfo> AllPossibleRenewCommands { get; }

        /// <summary>
        /// Takes the renew command that sets the table type.
        /// </summary>
        IArgument ConversionTableRenew { get; }

        /// <summary>
        /// The table's values in pairs: measured distance, then linearized distance.
        /// </summary>
        IArgument[] ConversionTableSensors { get; }
    }
}
