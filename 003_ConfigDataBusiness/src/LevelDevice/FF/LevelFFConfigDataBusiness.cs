/*
 * Reads and writes a Foundation Fieldbus level device's configuration through one argument set
 * that every operation shares. A read builds an FFConfigDataBlock from those arguments, either at
 * once when offline or after an asynchronous device read when online, and reports it through
 * DeviceServiceReadDone. An offline write copies each block field into the arguments as
 * invariant-culture text. It then adds the length-dependent arguments, converted to the new length
 * unit, stores all of them in the offline data model and raises DeviceServiceWriteDone. Because
 * the arguments are changed in place, the values a write sets stay in the same object that later
 * reads turn back into a block.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using BlockData.Contract.ConfigData.FF;
using BlockData.DataModel.ConfigData.FF;
using Communication.Extensions;
using Components.Contract;
using HMI.Core;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using Utils.Communication;
using UnitHandling;

namespace ConfigData.Business.LevelDevice.FF
{
    public class LevelFFConfigDataBusiness :  IConfigDataBusiness, IDeviceService
    {
        /// <summary>
        /// Gives access to both the offline data model and online device communication. The online
        /// flag picks which one is used.
        /// </summary>
        protected IDeviceAccess deviceAccess;
        /// <summary>
        /// Set once in the constructor. Both ReadData and WriteData branch on it to choose the
        /// data-model path or the device path.
        /// </summary>
        private readonly bool online;

        /// <summary>
        /// Holds the IFFConfigDataArguments passed to the constructor. Each method casts it back
        /// with as, and it is both the source of read values and the target filled before a write.
        /// </summary>
        public IServiceArguments Arguments { get; private set; }

        public event DeviceServiceReadDoneHandler DeviceServiceReadDone;
        public event DeviceServiceWriteDoneHandler DeviceServiceWriteDone;

        public LevelFFConfigDataBusiness(IFFConfigDataArguments arguments, IDeviceAccess deviceAccess, bool online)
        {
            Arguments = arguments;
            this.deviceAccess = deviceAccess;
            this.online = online;
        }

        /// <summary>
        /// Converts each length-dependent argument from the previous length unit to lenghtUnitCode.
        /// It overwrites each Value in place and returns only the arguments it converted.
        /// </summary>
        private List<IArgument> UpdateDependencyArguments(string lenghtUnitCode)
        {
            var lst = new List<IArgument>();
            var argFF = Arguments as IFFConfigDataArguments;
            var dependencyFF = argFF.DependencyArguments;

            // Both the previous and the new code must appear in LengthsUnits, because the Factor
            // and Offset of each match are read without a check.
            var previousCustomUnit = dependencyFF.LengthsUnits.FirstOrDefault(o => o.Value == dependencyFF.PreviousLengthUnitCode);
            var currentCustomUnit = dependencyFF.LengthsUnits.FirstOrDefault(o => o.Value == lenghtUnitCode);

            foreach (var dependencyArgument in dependencyFF.LengthUnitDependencyDataArguments)
            { 
                // An argument with the same Id in AllConfigDataArguments already gets its value
                // from the data block in GetDataToWrite. Only the others are converted, so the
                // combined write list holds no Id twice.
                if (argFF.AllConfigDataArguments.FirstOrDefault(o => o.Id == dependencyArgument.Id) == null) // skip if it is part of writable agrs
                {
                    // The stored text is parsed to a double and carried from the previous unit's
                    // factor and offset to the current unit's.
                    var val = UnitHandling.UnitConversion.ConvertActualValueInCustomUnit(UnitConversion.StringToDouble(dependencyArgument.Value), previousCustomUnit.Factor, previousCustomUnit.Offset, currentCustomUnit.Factor, currentCustomUnit.Offset);
                    // Invariant culture keeps a dot as the decimal separator, so 2.5 is stored as
                    // "2.5" and not "2,5" under a comma-decimal culture.
                    dependencyArgument.Value = val.ToString(CultureInfo.InvariantCulture);
                    lst.Add(dependencyArgument);
                }
            }
            return lst;
        }
       
        /// <summary>
        /// Copies every field of the block into its argument and returns all config arguments
        /// followed by the converted dependency arguments. The block must be an FFConfigDataBlock,
        /// otherwise the as cast yields null and the first field access throws.
        /// </summary>
        private IArgument[] GetDataToWrite(FFConfigDataBlock ffDataBlock)
        {
            var argFF = Arguments as IFFConfigDataArguments;

            argFF.MassUnitArgument.Value = ffDataBlock.MassUnitValue.ToString(CultureInfo.InvariantCulture);
            argFF.VolumeUnitArgument.Value = ffDataBlock.VolumeUnitValue.ToString(CultureInfo.InvariantCulture);
            argFF.VolumeFlowUnitArgument.Value = ffDataBlock.VolumeFlowUnitValue.ToString(CultureInfo.InvariantCulture);
            // The new length unit code must be assigned before the conversion at the end reads it
            // as the target unit. PreviousLengthUnitCode serves as the source unit.
            argFF.LengthUnitClassUnitCodeArgument.Value = ffDataBlock.LengthUnitClassUnitCode.ToString(CultureInfo.InvariantCulture);

            argFF.TankHeightArgument.Value = ffDataBlock.TankHeight.ToString(CultureInfo.InvariantCulture);
            argFF.TankTypeArgument.Value = ffDataBlock.TankType.ToString(CultureInfo.InvariantCulture);
            argFF.StillwellDiameterArgument.Value = ffDataBlock.StillwellDiameter.ToString(CultureInfo.InvariantCulture);
            argFF.StillwellHightArgument.Value = ffDataBlock.StillwellHight.ToString(CultureInfo.InvariantCulture);
            argFF.ReferenceOffsetArgument.Value = ffDataBlock.ReferenceOffset.ToString(CultureInfo.InvariantCulture);
            argFF.TankBottomOffsetArgument.Value = ffDataBlock.TankBottomOffset.ToString(CultureInfo.InvariantCulture);
            argFF.BlockingDistanceArgument.Value = ffDataBlock.BlockingDistance.ToString(CultureInfo.InvariantCulture);

            argFF.AntennaTypeArgument.Value = ffDataBlock.AntennaType.ToString(CultureInfo.InvariantCulture);
            argFF.AntennaExtensionArgument.Value = ffDataBlock.AntennaExtension.ToString(CultureInfo.InvariantCulture);
            argFF.DistancePieceArgument.Value = ffDataBlock.DistancePiece.ToString(CultureInfo.InvariantCulture);
            argFF.MeasuringModeArgument.Value = ffDataBlock.MeasuringMode.ToString(CultureInfo.InvariantCulture);
            argFF.ProductEpsilonRArgument.Value = ffDataBlock.ProductEpsilonR.ToString(CultureInfo.InvariantCulture);
            argFF.GasPhaseEpsilonRArgument.Value = ffDataBlock.GasPhaseEpsilonR.ToString(CultureInfo.InvariantCulture);
            argFF.TrackingVelocityArgument.Value = ffDataBlock.TrackingVelocity.ToString(CultureInfo.InvariantCulture);
            argFF.TimeConstantArgument.Value = ffDataBlock.TimeConstant.ToString(CultureInfo.InvariantCulture);
            argFF.MultipleReflectionEnableArgument.Value = ffDataBlock.MultipleReflectionEnable.ToString(CultureInfo.InvariantCulture);
            argFF.EmptySpectrumEnableArgument.Value = ffDataBlock.EmptySpectrumEnable.ToString(CultureInfo.InvariantCulture);
            argFF.OverfillDetectionEnableArgument.Value = ffDataBlock.OverfillDetectionEnable.ToString(CultureInfo.InvariantCulture);
            argFF.OverfillDetectionThresholdArgument.Value = ffDataBlock.OverfillDetectionThreshold.ToString(CultureInfo.InvariantCulture);
            argFF.MinimumPeakRequiredArgument.Value = ffDataBlock.MinimumPeakRequired.ToString(CultureInfo.InvariantCulture);
            argFF.MinimumPlausibilityWindowArgument.Value = ffDataBlock.MinimumPlausibilityWindow.ToString(CultureInfo.InvariantCulture);
            argFF.CorrectionOffsetStandardArgument.Value = ffDataBlock.CorrectionOffsetStandard.ToString(CultureInfo.InvariantCulture);
            argFF.CorrectionFactorStandardArgument.Value = ffDataBlock.CorrectionFactorStandard.ToString(CultureInfo.InvariantCulture);
            argFF.CorrectionOffsetExtArgument.Value = ffDataBlock.CorrectionOffsetExt.ToString(CultureInfo.InvariantCulture);
            argFF.CorrectionFactorExtArgument.Value = ffDataBlock.CorrectionFactorExt.ToString(CultureInfo.InvariantCulture);
            argFF.CorrectionOffsetMidArgument.Value = ffDataBlock.CorrectionOffsetMid.ToString(CultureInfo.InvariantCulture);
            argFF.CorrectionFactorMidArgument.Value = ffDataBlock.CorrectionFactorMid.ToString(CultureInfo.InvariantCulture);
            argFF.AmplitudeScalingFactorArgument.Value = ffDataBlock.AmplitudeScalingFactor.ToString(CultureInfo.InvariantCulture);
            argFF.CorrectionOffsetManualArgument.Value = ffDataBlock.CorrectionOffsetManual.ToString(CultureInfo.InvariantCulture);
            argFF.CorrectionFactorManualArgument.Value = ffDataBlock.CorrectionFactorManual.ToString(CultureInfo.InvariantCulture);
            argFF.NumberOfSubBandsArgument.Value = ffDataBlock.NumberOfSubBands.ToString(CultureInfo.InvariantCulture);
            argFF.NumberOfPointsInterpolationArgument.Value = ffDataBlock.NumberOfPointsInterpolation.ToString(CultureInfo.InvariantCulture);
            argFF.HighPassFilterTypeArgument.Value = ffDataBlock.HighPassFilterType.ToString(CultureInfo.InvariantCulture);

            var lst = new List<IArgument>();
            // The config arguments come first and the converted dependency arguments follow, as
            // one array for the data model write.
            lst.AddRange(argFF.AllConfigDataArguments.ToList());
            lst.AddRange(UpdateDependencyArguments(argFF.LengthUnitClassUnitCodeArgument.Value));

            return lst.ToArray();
        }

        /// <summary>
        /// Sends all config arguments to the device in one request. It returns true only when the
        /// status is RequestStatus.Success.
        /// </summary>
        private async Task<bool> ReadOnline()
        {
            var argFF = Arguments as IFFConfigDataArguments;
            return await deviceAccess.OnlineAccess.DeviceCommunication.ReadAsync(argFF.AllConfigDataArguments) == RequestStatus.Success;
        }

        /// <summary>
        /// Returns before an online read finishes, so callers must wait for DeviceServiceReadDone.
        /// Offline, the event fires on the caller's thread before the method returns. Online, it
        /// fires later from a thread-pool task.
        /// </summary>
        public void ReadData()
        {
            Logger.Info($"LevelFFConversionTableBusiness -> ReadData, online:{online}");
            // Each call gets a fresh payload and empty block, so an earlier read's block is never
            // reused.
            var payloadFF = new LevelFFConfigDataPayload()
            {
                CurrentOperation = ConfigDataOperation.Read,
                DataBlock = new FFConfigDataBlock()
            };

            if (!online) // offline
            {
                payloadFF.UpdateData(Arguments);
                ReadSuccessfull(payloadFF.DataBlock);
                return;
            }

            // online
            Task.Run(async () =>
            {
                bool result;
                // A thrown read is turned into a false result, so the caller still gets a
                // DeviceServiceReadDone through ReadFailed instead of the error being lost inside
                // the background task.
                try
                {
                    result = await ReadOnline();
                }
                catch (Exception)
                {
                    result = false;
                }
                if (!result)
                {
                    ReadFailed();
                }
                else
                {
                    // The block is filled from the arguments only after the device read succeeded.
                    payloadFF.UpdateData(Arguments);
                    ReadSuccessfull(payloadFF.DataBlock);
                }
            });

        }

        /// <summary>
        /// Offline, the computed arguments go to the data model and DeviceServiceWriteDone fires
        /// with true before the method returns.
        /// </summary>
        public void WriteData(IDataBlock dataBlock)
        {
            Logger.Info($"FFConfigDataBusiness -> WriteConfigData, online: {online}");

            if (!online)
            {
                deviceAccess.OfflineAccess.WriteDataToDataModel(GetDataToWrite(dataBlock as FFConfigDataBlock));
                DeviceServiceWriteDone?.Invoke(true, this);
                return;
            }

            throw new Exception("Write Online not implemented!!!");
        }

        private void ReadFailed()
        {
            // A failed read reports a null block together with false.
            DeviceServiceReadDone?.Invoke(null, false, this);
        }

        private void ReadSuccessfull(IDataBlock data)
        {
            // Data here always comes from ReadData's FFConfigDataBlock, so the cast does not lose
            // the block.
            DeviceServiceReadDone?.Invoke(data as FFConfigDataBlock, true, this);   
        }

        /// <summary>
        /// Does nothing, so an online read that has already started still runs to completion and
        /// raises its event.
        /// </summary>
        public void Stop()
        {
        }
    }
}
