using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.Contract.HART
{
    /// <summary>
    /// The HART conversion-table contract: the table's arguments, the live sensor value and unit
    /// (wet calibration) and the maximum age of values read.
    /// </summary>
    public interface IHartHmiContract : IBaseHmiContract
    {
        int MaxAge { get; }

        IArgument CurrentSensorValue { get; }

        IArgument CurrentSensorUnit { get; }

        IHartTable Table { get; }
    }
}
