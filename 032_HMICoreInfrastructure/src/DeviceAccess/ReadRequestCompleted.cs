namespace HMI.Core.Infrastructure.DeviceAccess
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Indicates that the read operation has been completed.
    /// </summary>
    /// <param name="readResults">Parameters read.</param>
    /// <param name="requestStatus">Status of this read request.</param>
    [Serializable]
    public delegate void ReadRequestCompleted(IEnumerable<ArgumentResult> readResults, RequestStatus requestStatus);
}
