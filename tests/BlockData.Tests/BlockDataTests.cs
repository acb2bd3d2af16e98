/*
 * Exercises the FF config-data, conversion-table and header-data businesses, each created by its
 * factory from a device double and a contract double, and also the tank picture view model. Read
 * and Write start a device job and block until its completion event fires, so the same tests hold
 * whether the double answers on the calling thread or later. Config data is checked online against
 * the device, offline against the contract's argument values, and with a device that reports
 * failure; the conversion table's type travels as the value of a renew command.
 */
using System;
using System.Linq;
using System.Threading;
using BlockData.Contract.HeaderData;
using BlockData.DataModel.ConfigData.FF;
using BlockData.DataModel.ConversionTable.FF;
using ConfigData.Business;
using ConversionTable.Business;
using Conversion.Contract.LevelDevice.FF;
using Device.Graphics.LevelDevice;
using DeviceGraphics.ViewModel;
using HeaderData.Business;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HmiCore.Tests;
using Utils.Communication;
using Xunit;

namespace BlockData.Tests
{
    public class BlockDataTests
    {
        /// <summary>
        /// Subscribes before calling ReadData, because a double that answers on the calling thread
        /// would raise DeviceServiceReadDone before a later subscription; a failed read comes back
        /// as null, and no answer within 5 seconds fails the test.
        /// </summary>
        private static IDataBlock Read(IDeviceService service)
        {
            IDataBlock block = null;
            var done = new ManualResetEventSlim();
            service.DeviceServiceReadDone += (data, success, sender) => { block = success ? data : null; done.Set(); };
            service.ReadData();
            Assert.True(done.Wait(5000));
            return block;
        }

        /// <summary>
        /// Same pattern as Read with a 10 second limit; outcome.Value is reached only after the
        /// wait succeeded, so the handler has already set it.
        /// </summary>
        private static bool Write(IDeviceService service, IDataBlock block)
        {
            bool? outcome = null;
            var done = new ManualResetEventSlim();
            service.DeviceServiceWriteDone += (success, sender) => { outcome = success; done.Set(); };
            service.WriteData(block);
            Assert.True(done.Wait(10000));
            return outcome.Value;
        }

        [Fact]
        public void ConfigData_ReadsFromDeviceOnline_FromArgumentsOffline_FailsWithDevice()
        {
            var contract = new ConfigContract();
            var device = new FakeDevice();
            device.Values["TankHeightArgument"] = "12.5";
            device.Values["TankTypeArgument"] = "3";

            var online = (FFConfigDataBlock)Read(ConfigDataBusinessFactory.CreateBusiness(device, contract, true));
            Assert.Equal(12.5, online.TankHeight);
            Assert.Equal(3, online.TankType);
            // No device value is set for HighPassFilterType here, and every argument of
            // ConfigContract starts as "1".
            Assert.Equal(1, online.HighPassFilterType);

            // The contract hands out one cached instance per argument, so this value is the one
            // the offline business reads.
            contract.TankHeightArgument.Value = "7";
            var offline = (FFConfigDataBlock)Read(ConfigDataBusinessFactory.CreateBusiness(new OfflineDevice(), contract));
            Assert.Equal(7, offline.TankHeight);

            // An online business over a device that answers with Failure reports a failed read,
            // which Read turns into null.
            device.Answer = RequestStatus.Failure;
            Assert.Null(Read(ConfigDataBusinessFactory.CreateBusiness(device, contract, true)));
            // A device that cannot answer online makes the read itself throw.
            Assert.Null(Read(ConfigDataBusinessFactory.CreateBusiness(new OfflineDevice(), contract, true)));
        }

        [Fact]
        public void ConfigData_WritesOfflineWithDependentValuesInNewLengthUnit_RefusesOnline()
        {
            var contract = new ConfigContract();
            // The contract's previous length unit code is 1010 (m) and the block carries 1013
            // (mm), so the dependent level argument is expected to go from 2 to 2000.
            var level = new ValueArgument("level", "level", "2");
            contract.Dependent.Add(level);
            contract.Dependent.Add(contract.TankHeightArgument);
            var device = new OfflineDevice();
            var block = new FFConfigDataBlock { LengthUnitClassUnitCode = 1013, TankHeight = 2500.5 };

            Assert.True(Write(ConfigDataBusinessFactory.CreateBusiness(device, contract), block));
            // TankHeight is also in the dependent list, yet the written value is the block's own
            // 2500.5, not a converted one.
            Assert.Equal("2500.5", device.Written.Single(a => a.Id == "TankHeightArgument").Value);
            Assert.Equal("1013", device.Written.Single(a => a.Id == "LengthUnitClassUnitCodeArgument").Value);
            Assert.Equal("2000", level.Value);
            Assert.Equal(38, device.Written.Count);

            // Assert.Throws needs the exact type System.Exception, so a derived exception type
            // would fail this line.
            Assert.Throws<Exception>(() => ConfigDataBusinessFactory.CreateBusiness(new FakeDevice(), contract, true).WriteData(block));
        }

        [Fact]
        public void ConversionTable_ReadsTypeFromRenewCommandAndPairs()
        {
            var device = new FakeDevice { Async = true };
            // The renew value 6 maps back to Mass through TableContract.AllPossibleRenewCommands,
            // and the sensor arguments s0 to s3 are read as the pairs (s0, s1) and (s2, s3).
            device.Values["renew"] = "6";
            device.Values["s0"] = "1.5";
            device.Values["s1"] = "10";
            device.Values["s2"] = "3";
            device.Values["s3"] = "20";

            var block = (FFConversionTableBlock)Read(ConversionTableBusinessFactory.CreateBusiness(device, new TableContract()));

            Assert.Equal((int)LevelFFConversionType.Mass, block.ConversionTableTypeSelector);
            Assert.Equal("1.5:10 3:20", string.Join(" ", block.ConversionTableSensors.Select(s => s.MeasuredDistance + ":" + s.LinearizedDistance)));
        }

        [Fact]
        public void ConversionTable_WritesRenewCommandThenPairsThatFit()
        {
            var device = new FakeDevice { Async = true };
            var block = new FFConversionTableBlock { ConversionTableTypeSelector = (int)LevelFFConversionType.Volume };
            block.ConversionTableSensors.Add(new Sensor { MeasuredDistance = 1, LinearizedDistance = 100 });
            block.ConversionTableSensors.Add(new Sensor { MeasuredDistance = 2.5, LinearizedDistance = 200 });
            block.ConversionTableSensors.Add(new Sensor { MeasuredDistance = 3, LinearizedDistance = 300 });

            // TableContract has only four sensor arguments, room for two pairs, so the third pair
            // (3, 300) does not reach the device; Volume goes out as renew value 5.
            Assert.True(Write(ConversionTableBusinessFactory.CreateBusiness(device, new TableContract()), block));
            Assert.Equal("5 1 100 2.5 200", string.Join(" ", new[] { "renew", "s0", "s1", "s2", "s3" }.Select(id => device.Values[id])));
        }

        [Fact]
        public void ConversionTable_WriteFails_WithoutRenewCommandForType_OrOffline()
        {
            var device = new FakeDevice();
            var block = new FFConversionTableBlock { ConversionTableTypeSelector = (int)LevelFFConversionType.Liniarization };
            // Liniarization has no entry in AllPossibleRenewCommands, so the write fails and the
            // device receives no value at all.
            Assert.False(Write(ConversionTableBusinessFactory.CreateBusiness(device, new TableContract()), block));
            Assert.Empty(device.Values);

            block.ConversionTableTypeSelector = (int)LevelFFConversionType.Volume;
            // A type that has a renew command still fails when the device is not online.
            Assert.False(Write(ConversionTableBusinessFactory.CreateBusiness(new FakeDevice { Online = false }, new TableContract()), block));
        }

        [Fact]
        public void HeaderData_ReadsHeaderBlock()
        {
            var device = new FakeDevice { Async = true };
            device.Values["tag"] = "LT-101";
            device.Values["descriptor"] = "Tank 1";

            var block = (IHeaderDataBlock)Read(HeaderDataBusinessFactory.CreateBusiness(device, new HeaderContract()));

            // The header block keys its values by argument id.
            Assert.Equal("LT-101", block.Values["tag"]);
            Assert.Equal("Tank 1", block.Values["descriptor"]);
        }

        [Fact]
        public void TankPicture_FlowLayoutReplacesTank_LevelLayoutFollowsAntennaTankAndDevice()
        {
            // The flow and still-well pictures differ only in the last constructor argument, 27
            // against 22; empty fields in the label strings are lines whose text is empty.
            var flow = new TankPictureViewModel(12, 3, 2, 27);
            Assert.Equal("C1.2 (max),C1.5,", Labels(flow));
            Assert.Equal("Boden,Boden,flow_chart_left_arrow,ow1400_device", Images(flow));

            var stillWell = new TankPictureViewModel(12, 3, 2, 22);
            Assert.Equal(",,C1.9,,C1.8,,C1.5,,C1.10,,C1.3,C1.11,,,,C1.4", Labels(stillWell));
            Assert.EndsWith("Flüssigkeit_wellig,Stillwerk,TankKonisch_Maske,TankKonisch,Stutzen,Sensor,Extension,Horn", Images(stillWell));

            var storage = new TankPictureViewModel(80, 0, 0, 22);
            Assert.Equal(",,C1.9,,C1.5,,C1.10,C1.2,C1.11,", Labels(storage));
            Assert.EndsWith("Fluessigkeit,Tank_Maske,Tank,Stutzen,Sensor,Rund", Images(storage));
        }

        /// <summary>
        /// Joins the texts of all lines, keeping empty ones, so positions in the expected string
        /// follow the order of Lines.
        /// </summary>
        private static string Labels(TankPictureViewModel picture) => string.Join(",", picture.Lines.Cast<LineItemViewModel>().Select(l => l.Text));

        /// <summary>
        /// Keeps only the last path segment of each image, without its .png suffix.
        /// </summary>
        private static string Images(TankPictureViewModel picture) =>
            string.Join(",", picture.Images.Cast<PictureItemViewModel>().Select(i => i.ImagePath.Split('/').Last().Replace(".png", "")));
    }
}
