namespace HMI.Core.Infrastructure.DeviceAccess
{
    using HMI.Core.Infrastructure.Enumerations;
    using HMI.Core.Infrastructure.Interfaces;

    /// <summary>
    /// Represents the type for structure to exchange data with devices.
    /// </summary>
    public class ArgumentIdentifier
    {
        /// <summary>
        /// Instance of this argument identifier.
        /// </summary>
        private IArgument argument;

        /// <summary>
        /// Represents the type for structure to exchange data with devices.
        /// </summary>
        /// <param name="arg">IArgument data.</param>
        public ArgumentIdentifier(IArgument arg)
        {
            this.argument = arg;
            // Name is taken from Label once; later changes to the argument's Label do not show
            // here.
            this.Name = arg.Label;
            this.CommunicationFormat = arg.CommunicationFormat;
            // Value, format and size are captured now. CommunicationId, by contrast, is read live
            // from the argument.
            this.Data = new DataValue(arg.Value, arg.ValueFormat, arg.ArraySize);
        }

        /// <summary>
        /// Gets the argument name.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Gets the communication Id of this argument.
        /// </summary>
        public string CommunicationId
        {
            // Read on each access, so a relink made by Update after construction is seen here.
            get => this.argument.CommunicationId;
        }

        /// <summary>
        /// Gets the communication format e.g. Nibble.
        /// </summary>
        public CommunicationFormat CommunicationFormat { get; private set; }

        /// <summary>
        /// Gets the Data value.
        /// </summary>
        public DataValue Data { get; private set; }

        /// <summary>
        /// Gets or sets the device Label.
        /// </summary>
        public string Label { get; set; }
    }
}
