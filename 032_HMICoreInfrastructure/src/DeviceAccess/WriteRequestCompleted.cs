namespace HMI.Core.Infrastructure.DeviceAccess
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Indicates that the write operation has been completed.
    /// </summary>
    /// <param name="writeResults">Parameters written.</param>
    /// <param name="requestStatus">Status of this write request.</param>
    [Serializable]
    public delegate void WriteRequestCompleted(IEnumerable<ArgumentResult> writeResults, RequestStatus requestStatus);
}
