/*
 * Drives the FDI transactions handler against an in-memory Device. The handler type is not
 * reachable by name from here, so it is found and created by reflection. Each test puts parameters
 * on the device as attributes under /ParameterSet/, starts a read or write transaction, and waits
 * on an event that the completion callback sets. It then checks the per-argument results and the
 * device's stored values.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using Fdi.DeviceAccess;
using Fdi.Frame.Host;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.FDI.Infrastructure;
using HMI.Runtime.FDI.Services.Communication;
using HMI.Runtime.FDI.Services.Communication.Online;
using Xunit;

namespace FdiRuntime.Tests
{
    /// <summary>
    /// Reads and writes through the transactions handler on the in-memory device. The handler gets a progress that shows
    /// nothing, as the frame's progress needs WPF's dispatcher.
    /// </summary>
    public class TransactionTests
    {
        /// <summary>
        /// xUnit makes a new instance per test, so each test gets its own empty device.
        /// </summary>
        private readonly Device device = new Device();
        private readonly IFdiDeviceTransactionsHandler handler;

        /// <summary>
        /// Reports IsActive without showing anything.
        /// </summary>
        private class NoProgress : ICommunicationProgress
        {
            public bool IsActive { get; set; }
        }

        public TransactionTests()
        {
            // GetType returns null if the name is not found, and CreateInstance would then throw
            // ArgumentNullException. The constructor takes the device and then the progress.
            Type handlerType = typeof(FdiDeviceCommunication).Assembly.GetType("HMI.Runtime.FDI.Services.Communication.Online.FdiDeviceTransactionsHandler");
            handler = (IFdiDeviceTransactionsHandler)Activator.CreateInstance(handlerType, device, new NoProgress());
        }

        /// <summary>
        /// Stores the name, the data-type code and the value on the device node. It returns an
        /// en-US argument with the given value format, and an array size of -1 for a scalar.
        /// </summary>
        private IArgument Parameter(string name, object value, int dataType, ValueFormat format = ValueFormat.Unknown, int arraySize = -1)
        {
            device.SetAttribute("/ParameterSet/" + name, AttributeType.ATT_NAME, name);
            device.SetAttribute("/ParameterSet/" + name, AttributeType.ATT_DATA_TYPE, dataType);
            device.SetAttribute("/ParameterSet/" + name, AttributeType.Value, value);
            return new Argument(new CultureInfo("en-US"), name, "", CommunicationFormat.UInt8, format, arraySize);
        }

        [Fact]
        public void Read_ReportsAFailure_WhenAResultCannotBeConverted()
        {
            // The elements of the hex array are not on the device, so there is no value to show as hex.
            IArgument array = Parameter("P1", null, 3, ValueFormat.HexString, 2);
            // The callback runs asynchronously, so the test blocks on this event.
            var done = new ManualResetEvent(false);
            List<ArgumentResult> results = null;
            RequestStatus status = RequestStatus.Success;

            handler.CreateReadTransaction(new[] { array }, (r, s) => { results = r.ToList(); status = s; done.Set(); }, 0, true);

            // If the callback never arrives, WaitOne returns false after 5 seconds and the test
            // fails instead of hanging.
            Assert.True(done.WaitOne(5000));
            Assert.Equal(RequestStatus.Failure, status);
            // Assert.Single also checks that exactly one result came back.
            Assert.False(Assert.Single(results).IsValid);
        }

        [Fact]
        public void Read_TypesAnUnsignedParameterAsInteger()
        {
            IArgument unsigned = Parameter("P1", 7u, 3);
            var done = new ManualResetEvent(false);

            handler.CreateReadTransaction(new[] { unsigned }, (r, s) => done.Set(), 0, true);

            Assert.True(done.WaitOne(5000));
            // The data type is expected to be set on the argument during the read.
            Assert.Equal(Fdi.DataTypes.DataType.Integer, unsigned.AsFdiArgument().DataType);
        }

        [Fact]
        public void Write_ReportsEachArgumentByItsOwnResult_WhenAnArrayCannotBeWritten()
        {
            // "01" fills one of the array's two bytes, so the array is not written; the float after it is.
            IArgument array = Parameter("P1", (byte)0, 3, ValueFormat.HexString, 2);
            array.Value = "01";
            IArgument scalar = Parameter("P2", 1f, 4);
            // The text "5" is expected to reach the device as the float 5.
            scalar.Value = "5";
            IArgument text = Parameter("P3", "", 9);
            text.Value = "TAG1";
            var done = new ManualResetEvent(false);
            List<ArgumentResult> results = null;

            handler.CreateWriteTransaction(new[] { array, scalar, text }, (r, s) => { results = r.ToList(); done.Set(); }, true);

            Assert.True(done.WaitOne(5000));
            // Results come back in argument order, so one argument's failure does not mark the
            // others as failed.
            Assert.False(results[0].IsValid);
            Assert.True(results[1].IsValid);
            Assert.Equal(5f, device.GetAttribute("/ParameterSet/P2", AttributeType.Value));
            Assert.True(results[2].IsValid);
            Assert.Equal("TAG1", device.GetAttribute("/ParameterSet/P3", AttributeType.Value));
        }
    }
}
