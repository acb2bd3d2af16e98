using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using BlockData.Contract.ConversionTable.FF;
using Utils.Communication;

namespace BlockData.DataModel.ConversionTable.FF
{
    /// <summary>
    /// The FF conversion table: its type (a LevelFFConversionType value) and its rows.
    /// </summary>
    public class FFConversionTableBlock : IDataBlock
    {
        public int ConversionTableTypeSelector { get; set; }

        public List<Sensor> ConversionTableSensors { get; set; } = new List<Sensor>();

        /// <summary>
        /// The type is the one whose renew command the renew argument holds (0 if none); the rows
        /// are the sensor arguments taken in pairs, an odd last one dropped.
        /// </summary>
        public void FromContract(IServiceArguments contract)
        {
            var args = contract as IFFConversionTableArguments;

            ConversionTableTypeSelector = (int)args.AllPossibleRenewCommands.FirstOrDefault(c => c.Value.CommandValue == args.ConversionTableRenew.Value).Key;

            ConversionTableSensors = new List<Sensor>();
            for (int i = 0; i < args.ConversionTableSensors.Length - 1; i += 2)
            {
                double.TryParse(args.ConversionTableSensors[i].Value, NumberStyles.Float, CultureInfo.InvariantCulture, out double measured);
                double.TryParse(args.ConversionTableSensors[i + 1].Value, NumberStyles.Float, CultureInfo.InvariantCulture, out double linearized);
                ConversionTableSensors.Add(new Sensor { MeasuredDistance = measured, LinearizedDistance = linearized });
            }
        }
    }
}
