/*
 * Data a start screen exposes: its image, the available device types, the current device type, and
 * its links.
 */
using System.Collections.Generic;

using HMI.Core.Infrastructure.Interfaces;

namespace StartPlugin.Contract
{
    public interface IStartContract : IHmiContract
    {
        IArgument StartScreenImage { get; }
        IEnumerable<DeviceTypeInfo> AvailableDeviceTypes { get; }
        IArgument CurrentDeviceType { get; }

        IEnumerable<StartLink> Links { get; }
    }
}
