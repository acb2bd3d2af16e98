/*
 * Groups the contract config's argument arrays for the NE107 states and converts bit-string
 * arguments to and from ulong words. StatusReadState and MappingTransmission read the status,
 * mapping and measurement arrays from here and use ToWords and FromWords to move words between
 * these arguments and the StatusInfo.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using NE107.Contract;
using UnitHandling;

namespace NE107.Business.Bus
{
    /// <summary>
    /// The arguments that the NE107 states read and write.
    /// </summary>
    public class NE107Args : IArgumentGroups
    {
        public NE107Args(NE107ContractConfig config)
        {
            this.SelectedMeasurementIndex = config.SelectedMeasurementIndex;
            this.StatusArguments = config.StatusArguments;
            this.ExtendedStatusArguments = config.ExtendedStatusArguments;
            this.MappingArguments = config.MappingArguments;
            this.ExtendedMappingArguments = config.ExtendedMappingArguments;
            this.AvailableMeasurements = new List<MeasurementArgs>();
            IArgument[] measurements = config.MeasurementArguments;
            // Measurement arguments come in triples: value, unit code, and an argument whose value
            // names the available units. A trailing one or two arguments form no measurement; with
            // 7 arguments, i takes 0 and 3, giving 2 measurements, and index 6 is left out.
            for (int i = 0; i + 2 < measurements.Length; i += 3)
            {
                // The third argument's value, together with the environment, picks the unit list
                // loaded for this measurement.
                this.AvailableMeasurements.Add(new MeasurementArgs(measurements[i], measurements[i + 1],
                    MeasurmentUnitHelper.LoadUnits(config.Environment, measurements[i + 2].Value)));
            }
        }

        public IArgument SelectedMeasurementIndex { get; private set; }

        public List<MeasurementArgs> AvailableMeasurements { get; private set; }

        public IArgument[] StatusArguments { get; private set; }

        public IArgument[] ExtendedStatusArguments { get; private set; }

        public IArgument[] MappingArguments { get; private set; }

        public IArgument[] ExtendedMappingArguments { get; private set; }

        /// <summary> The selected measurement, or null when the index is out of range.</summary>
        public MeasurementArgs SelectedMeasurement
        {
            get
            {
                int index = this.SelectedMeasurementIndex.GetValueAsInt();
                // An index such as -1, or one equal to Count, gives null, and StatusReadState then
                // reads no measurement.
                return index >= 0 && index < this.AvailableMeasurements.Count ? this.AvailableMeasurements[index] : null;
            }
        }

        /// <summary> The values of bit-string arguments as numbers (an unreadable value counts as 0).</summary>
        public static ulong[] ToWords(IArgument[] arguments)
        {
            // NumberStyles.Integer accepts a sign, but a negative value cannot parse as ulong, so
            // it becomes 0, as does empty or non-numeric text.
            return arguments.Select(argument => ulong.TryParse(argument.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, out ulong word) ? word : 0UL).ToArray();
        }

        public static void FromWords(IArgument[] arguments, ulong[] words)
        {
            // Each argument takes the word at its own index, so words must be at least as long as
            // arguments; MappingTransmission sizes its arrays from the same argument arrays.
            for (int i = 0; i < arguments.Length; i++)
            {
                // Invariant culture matches ToWords, so a word written here parses back to the
                // same number.
                arguments[i].Value = words[i].ToString(CultureInfo.InvariantCulture);
            }
        }
    }
}
