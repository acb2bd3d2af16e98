namespace HMI.Core.Infrastructure.DeviceAccess
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Indicates that one or more monitored items has updated
    /// </summary>
    /// <param name="updatedElements">The monitored items which have been updated</param>
    /// <param name="subscriptionId">The subscription which has detected the update</param>
    public delegate void SubscriptionDataChanged(IEnumerable<ArgumentResult> updatedElements, Guid subscriptionId);
}
