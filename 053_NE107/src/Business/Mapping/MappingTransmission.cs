/*
 * Moves the mapping between StatusInfo and the config's mapping arguments, and runs a state
 * machine with a MappingTransferState to read or write those arguments on the device. Every step
 * is reported through the config's MappingUpdated event: Reading or Writing before a transfer,
 * Read, Written or Error after it, and Changed or Default on local edits. The config must be
 * initialized first, because Args casts its Arguments.
 */
using System.Linq;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using NE107.Business.Bus;
using NE107.Business.Configuration;
using NE107.Business.Payload;

namespace NE107.Business.Mapping
{
    /// <summary>
    /// Transfers the mapping arguments with a state machine and tells the config how it went.
    /// </summary>
    public class MappingTransmission : IMappingTransmission, IDataProcessor
    {
        private readonly MappingConfig config;
        /// <summary>
        /// Holds the direction of the latest Transfer so NotifySuccess can report Written rather
        /// than Read.
        /// </summary>
        private bool writing;

        public MappingTransmission(MappingConfig config)
        {
            this.config = config;
            this.StateMachine = new StateMachine();
            // Attaching this instance links the machine to the NotifySuccess and NotifyFailure
            // handlers below.
            this.StateMachine.Attach(this);
        }

        public IStateMachine StateMachine { get; private set; }

        private NE107Args Args => (NE107Args)this.config.Arguments;

        public void ReadFromDevice()
        {
            this.Transfer(false);
        }

        public void WriteToDevice()
        {
            this.Transfer(true);
        }

        public void WriteMappingToPayload(StatusInfo info)
        {
            info.SetMapping(NE107Args.ToWords(this.Args.MappingArguments), NE107Args.ToWords(this.Args.ExtendedMappingArguments));
        }

        public void WriteMappingToArguments(StatusInfo info)
        {
            // Both arrays are sized from their argument arrays, so FromWords has one word for each
            // argument; GetMapping clears them before filling.
            ulong[] map = new ulong[this.Args.MappingArguments.Length];
            ulong[] extendedMap = new ulong[this.Args.ExtendedMappingArguments.Length];
            info.GetMapping(map, extendedMap);
            NE107Args.FromWords(this.Args.MappingArguments, map);
            NE107Args.FromWords(this.Args.ExtendedMappingArguments, extendedMap);
            // Changed signals that the arguments now hold edits not yet written to the device.
            this.config.OnMappingUpdated(MappingState.Changed);
        }

        public void SetToDefault()
        {
            foreach (IArgument argument in this.Args.MappingArguments.Concat(this.Args.ExtendedMappingArguments))
            {
                // Both mapping and extended mapping arguments go back to their defaults; the
                // device is not touched.
                argument.Value = argument.DefaultValue;
            }

            this.config.OnMappingUpdated(MappingState.Default);
        }

        public bool NotifySuccess(IPayload payload)
        {
            this.config.OnMappingUpdated(this.writing ? MappingState.Written : MappingState.Read);
            return true;
        }

        public bool NotifyFailure()
        {
            this.config.OnMappingUpdated(MappingState.Error);
            return true;
        }

        private void Transfer(bool write)
        {
            // The flag is set before the machine runs, so it is already in place by the time
            // NotifySuccess reads it.
            this.writing = write;
            this.config.OnMappingUpdated(write ? MappingState.Writing : MappingState.Reading);
            // No clock is passed, so each call runs the transfer once, with the config's
            // StatusInfo as payload.
            this.StateMachine.Initialize(new MappingTransferState(this.config.Arguments, this.config.DeviceAccess, this.StateMachine, write), this.config.StatusInfo, null, this.config.PluginId);
            this.StateMachine.Run();
        }
    }
}
