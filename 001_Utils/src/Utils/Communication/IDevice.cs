/*
 * Declares a device service that reads data, writes an IDataBlock and stops. It reports each
 * finished read or write through an event carrying the success flag and the service itself.
 */
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace Utils.Communication
{
    public delegate void DeviceServiceReadDoneHandler(IDataBlock data, bool success, IDeviceService currentService);
    public delegate void DeviceServiceWriteDoneHandler(bool success, IDeviceService currentService);
    
    public interface IDeviceService
    {
        void ReadData();
        void WriteData(IDataBlock dataBlock);
        void Stop();
        IServiceArguments Arguments { get; }
        event DeviceServiceReadDoneHandler DeviceServiceReadDone;
        event DeviceServiceWriteDoneHandler DeviceServiceWriteDone;
       
    }
}
