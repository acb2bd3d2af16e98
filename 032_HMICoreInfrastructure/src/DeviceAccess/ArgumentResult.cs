namespace HMI.Core.Infrastructure.DeviceAccess
{
    using System;

    /// <summary>
    /// Represents the Argument result class.
    /// </summary>
    [Serializable]
    public class ArgumentResult
    {
        /// <summary>
        /// Represents the Argument result class.
        /// </summary>
        /// <param name="communicationId">Argument Communication Id.</param>
        /// <param name="data">Data Value.</param>
        /// <param name="isValid">Is this a valid argument?</param>
        /// <param name="label">Argument Label.</param>
        /// <param name="errorMessage">Error Message.</param>
        public ArgumentResult(string communicationId, DataValue data, bool isValid, string label, string errorMessage = null)
        {
            this.CommunicationId = communicationId;
            this.Data = data;
            // Local time at construction, not when the device produced the value.
            this.TimeStamp = DateTime.Now;
            this.IsValid = isValid;
            this.Label = label;
            this.ErrorMessage = errorMessage;
        }

        /// <summary>
        /// Gets Argument Communication Id.
        /// </summary>
        public string CommunicationId { get; private set; }

        /// <summary>
        /// Gets the Data Value.
        /// </summary>
        public DataValue Data { get; private set; }

        /// <summary>
        /// Gets the timestamp.
        /// </summary>
        public DateTime TimeStamp { get; private set; }

        /// <summary>
        /// Gets a value indicating whether the update is valid.
        /// </summary>
        public bool IsValid { get; private set; }

        /// <summary>
        /// Gets the error message.
        /// </summary>
        public string ErrorMessage { get; private set; }

        /// <summary>
        /// Gets the argument label.
        /// </summary>
        public string Label { get; private set; }
    }
}
