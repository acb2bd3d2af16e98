/*
 * Static lookups for Level FF conversion tables. The conversion type is stored as an integer
 * string in an IConversionInfo; the helpers map it to the output unit selected in the contract, or
 * to the renew command registered for that type. Every GetNewConversionTableCommand overload ends
 * in a dictionary lookup on the enum. The int overload casts its argument, the IConversionInfo
 * overload parses Value, and the contract overload takes the contract's AllPossibleRenewCommands
 * and passes them down.
 */
using Components.Contract;
using Conversion.Contract;
using Conversion.Contract.LevelDevice;
using Conversion.Contract.LevelDevice.FF;
using System.Collections.Generic;
using System.Linq;

namespace Conversion.Business.LevelDevice.FF
{
	/// <summary>
	/// Static helper class for reading/setting values to Level devices
	/// </summary>
	public class LevelFFConversionHelper
	{
		public static IMeasurementUnit GetDeviceOutputUnit(IConversionInfo convInfo, ILevelFFConversionHmiContract contract)
		{
			IMeasurementUnit outputUnit = null;

			// int.Parse throws on a non-integer Value; an integer outside the enum still casts and
			// then matches no branch.
			LevelFFConversionType convType = (LevelFFConversionType)int.Parse(convInfo.Value);

			if (convType == LevelFFConversionType.Liniarization)
			{
				// Picks the list entry whose Value equals the currently selected length unit's
				// Value, or null if none does.
				outputUnit = contract.LengthsUnits.FirstOrDefault(u => u.Value == contract.LengthUnit.Value);
			}
			else if (convType == LevelFFConversionType.Volume)
			{
				outputUnit = contract.VolumeUnits.FirstOrDefault(u => u.Value == contract.VolumeUnit.Value);
			}
			else if (convType == LevelFFConversionType.Mass)
			{
				outputUnit = contract.MassUnits.FirstOrDefault(u => u.Value == contract.MassUnit.Value);
			}
			else if (convType == LevelFFConversionType.VolumeFlow)
			{
				outputUnit = contract.VolumeFlowUnits.FirstOrDefault(u => u.Value == contract.VolumeFlowUnit.Value);
			}

			// Null for any conversion type other than the four handled, or when the selected unit
			// is missing from its list.
			return outputUnit;
		}

		public static RenewTypeInfo GetNewConversionTableCommand(int convType, IDictionary<LevelFFConversionType, RenewTypeInfo> allPossibleRenewCommands)
		{
			RenewTypeInfo result = null;

			// The int is cast straight to the enum, so any integer is looked up; a missing key
			// yields null, not an exception.
			if (allPossibleRenewCommands.TryGetValue((LevelFFConversionType)convType, out RenewTypeInfo dictValue))
			{
				result = dictValue;
			}

			return result;
		}

		public static RenewTypeInfo GetNewConversionTableCommand(LevelFFConversionType convType, IDictionary<LevelFFConversionType, RenewTypeInfo> allPossibleRenewCommands)
		{
			RenewTypeInfo result = null;

			if (allPossibleRenewCommands.TryGetValue(convType, out RenewTypeInfo dictValue))
			{
				result = dictValue;
			}

			return result;

		}

		public static RenewTypeInfo GetNewConversionTableCommand (IConversionInfo convInfo, IDictionary<LevelFFConversionType, RenewTypeInfo> allPossibleRenewCommands)
		{
			// int.Parse throws FormatException when convInfo.Value is not an integer string.
			return GetNewConversionTableCommand((LevelFFConversionType)int.Parse(convInfo.Value), allPossibleRenewCommands);
		}

		public static RenewTypeInfo GetNewConversionTableCommand(IConversionInfo convInfo, ILevelFFConversionHmiContract contract)
		{
			return GetNewConversionTableCommand(convInfo, contract.AllPossibleRenewCommands);
		}
	}
}
