using System;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    /// <summary>
    /// A subscription that the transactions handler keeps until it is cancelled.
    /// </summary>
    internal interface IFdiDeviceSubscription
    {
        Guid Id { get; }

        void Subscribe();

        void Unsubscribe();
    }
}
