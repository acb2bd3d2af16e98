using NE107.Business.Payload;

namespace NE107.Business.Mapping
{
    /// <summary>
    /// Moves the mapping between the status info, the arguments and the device.
    /// </summary>
    public interface IMappingTransmission
    {
        /// <summary> Arguments to status info.</summary>
        void WriteMappingToPayload(StatusInfo info);

        /// <summary> Status info to arguments.</summary>
        void WriteMappingToArguments(StatusInfo info);

        void WriteToDevice();

        void ReadFromDevice();

        /// <summary> Sets the arguments to their default values.</summary>
        void SetToDefault();
    }
}
