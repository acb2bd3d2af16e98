using System.Collections.Generic;
using Components.Contract;
using HMI.Core.Infrastructure.Interfaces;

namespace BlockData.Contract.ConfigData.FF
{
    /// <summary>
    /// Values that depend on the length unit and are rescaled when it changes.
    /// </summary>
    public interface IFFConfigDependencyArguments
    {
        IEnumerable<IMeasurementUnit> LengthsUnits { get; }

        /// <summary>
        /// Unit code the dependent values are expressed in.
        /// </summary>
        string PreviousLengthUnitCode { get; }

        IEnumerable<IArgument> LengthUnitDependencyDataArguments { get; }
    }
}
