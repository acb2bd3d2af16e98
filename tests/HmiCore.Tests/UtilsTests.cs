/*
 * Tests communication helpers against FakeDevice. ReadBusiness reads a data block described by
 * IServiceArguments into IPayloadUtils and then calls its success or failure callback. Further
 * tests cover the task-returning ReadAsync and WriteAsync extensions and PeriodicTask. Callbacks
 * may run on another thread, so the tests wait on events with a 5 second limit and fail an assert
 * instead of hanging.
 */
using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Communication.Extensions;
using Comunication.Utils;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using Utils.Communication;
using Utils.Communication.Read;
using Xunit;

namespace HmiCore.Tests
{
    public class UtilsTests
    {
        private class BlockArguments : IServiceArguments
        {
            /// <summary>
            /// The second ValueArgument parameter is the communication id that FakeDevice looks up:
            /// "level", then "unit".
            /// </summary>
            public IArgument[] Args = { new ValueArgument("1", "level", "0"), new ValueArgument("2", "unit", "0") };

            public IArgument[] GetReadableArguments() => this.Args;
        }

        private class Block : IDataBlock
        {
            public string[] Values;

            /// <summary>
            /// Copies the argument values in order, so a joined result of "1.5;45" is level
            /// followed by unit.
            /// </summary>
            public void FromContract(IServiceArguments contract) => this.Values = contract.GetReadableArguments().Select(a => a.Value).ToArray();
        }

        private class BlockPayload : IPayloadUtils
        {
            public IDataBlock DataBlock { get; } = new Block();

            public void UpdateData(IServiceArguments readArguments) => this.DataBlock.FromContract(readArguments);
        }

        /// <summary>
        /// Runs one read and returns the joined block values, or "failed" if the failure callback
        /// ran.
        /// </summary>
        private static string Read(FakeDevice device)
        {
            string outcome = null;
            var done = new ManualResetEventSlim();
            var business = new ReadBusiness(device, block => { outcome = string.Join(";", ((Block)block).Values); done.Set(); },
                () => { outcome = "failed"; done.Set(); });
            business.Read(new BlockArguments(), new BlockPayload());
            Assert.True(done.Wait(5000));
            return outcome;
        }

        [Fact]
        public void ReadBusiness_ReadsBlockThroughStateMachine_AgainOnEachRead()
        {
            // With Async set, callbacks run on the thread pool. The AutoResetEvent clears after
            // each wait, so the second read's signal is awaited on its own.
            var device = new FakeDevice { Async = true };
            device.Values["level"] = "1.5";
            device.Values["unit"] = "45";
            string outcome = null;
            var done = new AutoResetEvent(false);
            var business = new ReadBusiness(device, block => { outcome = string.Join(";", ((Block)block).Values); done.Set(); }, () => { outcome = "failed"; done.Set(); });

            business.Read(new BlockArguments(), new BlockPayload());
            Assert.True(done.WaitOne(5000));
            Assert.Equal("1.5;45", outcome);

            // The same ReadBusiness is reused, and the new value has to show up, so nothing is
            // cached between Read calls.
            device.Values["level"] = "2";
            business.Read(new BlockArguments(), new BlockPayload());
            Assert.True(done.WaitOne(5000));
            Assert.Equal("2;45", outcome);
        }

        [Fact]
        public void ReadBusiness_ReportsFailure_WhenOfflineOrReadFails()
        {
            // Failure is reported both when the device is offline with a Success answer and when
            // an online device answers Failure.
            Assert.Equal("failed", Read(new FakeDevice { Online = false }));
            Assert.Equal("failed", Read(new FakeDevice { Answer = RequestStatus.Failure }));
        }

        [Fact]
        public async Task DeviceCommunicationExtensions_ReadAndWriteAsTasks()
        {
            var device = new FakeDevice();
            device.Values["level"] = "3";
            IArgument[] args = { new ValueArgument("1", "level", "0"), new ValueArgument("2", "missing", "keep") };

            // The device answers synchronously here. Read values are written back into the
            // arguments, and "missing" has no entry, so its value "keep" is left alone.
            Assert.Equal(RequestStatus.Success, await device.ReadAsync(args));
            Assert.Equal("3", args[0].Value);
            Assert.Equal("keep", args[1].Value);

            args[0].Value = "4";
            // The cast selects the overload whose second parameter is a string.
            Assert.Equal(RequestStatus.Success, await device.WriteAsync(args, (string)null));
            Assert.Equal("4", device.Values["level"]);

            device.Answer = RequestStatus.Failure;
            Assert.Equal(RequestStatus.Failure, await device.ReadAsync(args));
            Assert.Equal("4", args[0].Value);
        }

        [Fact]
        public async Task PeriodicTask_RunsEachPeriodUntilCancelled()
        {
            int runs = 0;
            var cancel = new CancellationTokenSource();
            // The action cancels the token on its third run, and Run completes after exactly 3
            // runs.
            await PeriodicTask.Run(() => { if (++runs == 3) cancel.Cancel(); return Task.FromResult(0); }, TimeSpan.FromMilliseconds(5), cancel.Token);
            Assert.Equal(3, runs);

            // The token is already cancelled, so RunOnce throws without running the action and
            // runs stays at 3.
            await Assert.ThrowsAnyAsync<OperationCanceledException>(() => PeriodicTask.RunOnce(() => { runs++; return Task.FromResult(0); }, TimeSpan.FromMilliseconds(5), cancel.Token));
            Assert.Equal(3, runs);
        }
    }
}
