/*
 * Converts FDI read results and argument values between device data and HMI values. The Extract
 * methods turn a ReadResult into typed values; most return a default, null or empty value when
 * StatusCodeOk rejects the status. ConvertFromRead rewrites hex-string arguments from arrays of
 * numbers into one hex text, and ConvertArrayForWrite splits such text back into ULongValue items,
 * so the two round-trip for the same format and array size, with the digit width per item set by
 * CommunicationFormat.
 */
using Fdi.DataTypes;
using Fdi.DeviceAccess;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Enumerations;
using System.Linq;
using DataValue = Fdi.DataTypes.DataValue;

namespace HMI.Runtime.FDI.Services.Communication
{
    static class FdiDataConverter
    {
        public static T ExtractValueAsEnum<T>(ReadResult result)
        {
            // The status code is not checked here. The value's text is parsed as an enum name or
            // number; text that is neither throws from Enum.Parse.
            if (result.Value != null && result.Value.Value != null)
            {
                return (T)System.Enum.Parse(typeof(T), result.Value.Value.ToString());
            }
            return default(T);
        }

        public static T ExtractValue<T>(ReadResult result)
        {
            // A rejected status gives null, so T should be a reference or nullable type; unboxing
            // null into a plain value type throws.
            return (T)(StatusCodeOk(result.StatusCode) ? (object)result.Value.Value : null);
        }

        public static T[] ExtractValueArray<T>(ReadResult result)
        {
            var results = ExtractValue<Fdi.FdiList<DataValue>>(result);
            if (results == null)
            {
                return null;
            }
            T[] array = new T[results.Count];
            for (int i = 0; i < results.Count; i++)
            {
                // Each item's inner Value is unboxed, so its boxed type must be exactly T.
                array[i] = (T)results[i].Value;
            }

            return array;
        }

        public static T[] ExtractArray<T>(ReadResult result)
        {
            var results = ExtractValue<Fdi.FdiList<DataValue>>(result);
            if (results == null)
            {
                return null;
            }
            // Unlike ExtractValueArray, this casts the DataValue items themselves, not their inner
            // values.
            return results.Cast<T>().ToArray();
        }

        public static string ExtractValueAsString(ReadResult result)
        {
            if (StatusCodeOk(result.StatusCode) == false)
            {
                return "";
            }

            return result.Value.Value.ToString();
        }

        public static int ExtractValueAsInt(ReadResult result)
        {
            if (StatusCodeOk(result.StatusCode) == false || result.Value.Value == null)
            {
                return 0;
            }

            int i;
            // Non-integer text gives 0: "12.5" fails int.TryParse, and so does a value beyond the
            // int range.
            if (int.TryParse(result.Value.Value.ToString(), out i) == false)
            {
                return 0;
            }

            return i;
        }

        public static T ExtractValueAsStruct<T>(ReadResult result) where T : struct
        {
            if (StatusCodeOk(result.StatusCode) == false || result.Value.Value == null)
            {
                return default(T);
            }

            // A direct unbox: the boxed type must match T exactly, so a boxed int read as long
            // throws InvalidCastException.
            return (T)result.Value.Value;
        }

        public static bool StatusCodeOk(StatusCode code)
        {
            // Initialized and the four listed codes count as OK; every other code is rejected.
            if (code == StatusCode.Initialized
                || code == (StatusCode)0xE00000
                || code == (StatusCode)0xDC0000
                || code == (StatusCode)0x960000
                || code == (StatusCode)0xDD0000)
            {
                return true;
            }

            return false;
        }

        public static string ObtainHexString(CommunicationFormat communicationFormat, object obj)
        {
            // The value goes through its text, so negative, fractional or unparsable values become
            // 0. The format's digits are a minimum width: UInt8 gives 0A for 10, but 300 still
            // gives 12C.
            var uVal = ConvertObjectToUlong(obj);
            switch (communicationFormat)
            {
                case CommunicationFormat.Nibble:
                    return uVal.ToString("X1");
                case CommunicationFormat.UInt8:
                    return uVal.ToString("X2");
                case CommunicationFormat.UInt16:
                    return uVal.ToString("X4");
                case CommunicationFormat.UInt32:
                    return uVal.ToString("X8");
                default:
                    return "";
            }
        }

        public static ulong ObtainUlongFromHex(CommunicationFormat communicationFormat, string hexStr)
        {
            // All four formats parse the same way with no width check, so FFF under Nibble returns
            // 4095; any other format returns 0.
            switch (communicationFormat)
            {
                case CommunicationFormat.Nibble:
                    return System.Convert.ToUInt64(hexStr, 16);
                case CommunicationFormat.UInt8:
                    return System.Convert.ToUInt64(hexStr, 16);
                case CommunicationFormat.UInt16:
                    return System.Convert.ToUInt64(hexStr, 16);
                case CommunicationFormat.UInt32:
                    return System.Convert.ToUInt64(hexStr, 16);
                default:
                    return 0;
            }
        }

        public static int ConvertObjectToInt(object obj)
        {
            int val = 0;
            // The TryParse result is ignored; on failure val is 0.
            int.TryParse(obj.ToString(), out val);

            return val;
        }

        public static ulong ConvertObjectToUlong(object obj)
        {
            ulong val = 0;
            ulong.TryParse(obj.ToString(), out val);

            return val;
        }

        public static bool ConvertFromRead(ArgumentIdentifier argIdentifier)
        {
            var dFormat = argIdentifier.Data.Format;
            // Only hex-string arguments are changed; the method always returns true.
            if (dFormat == ValueFormat.HexString)
            {
                return ConvertFromRead_HexString(argIdentifier);
            }

            return true;
        }

        public static bool ConvertFromRead_HexString(ArgumentIdentifier argIdentifier)
        {
            string hexResult = "";
            // An ArraySize of zero or more means Value is an object[] of items, and zero gives an
            // empty string; a negative size means a single scalar value.
            if (argIdentifier.Data.ArraySize >= 0)
            {
                if (argIdentifier.CommunicationFormat == CommunicationFormat.Nibble)
                {
                    var objValues = (object[])argIdentifier.Data.Value;
                    // Nibble arrays are emitted pairwise swapped: [1,2,3] becomes 2,1,3 -> "213".
                    for (int i = 0; i + 1 < objValues.Length; i += 2)
                    {
                        hexResult += (ObtainHexString(argIdentifier.CommunicationFormat, objValues[i + 1]));
                        hexResult += (ObtainHexString(argIdentifier.CommunicationFormat, objValues[i]));
                    }
                    if (objValues.Length % 2 != 0)
                    {
                        hexResult += (ObtainHexString(argIdentifier.CommunicationFormat, objValues[objValues.Length - 1]));
                    }
                    argIdentifier.Data.Value = hexResult;
                }
                else
                {
                    foreach (var value in (object[])argIdentifier.Data.Value)
                    {
                        // Items are concatenated in order: UInt8 [1, 255] becomes 01FF.
                        hexResult += (ObtainHexString(argIdentifier.CommunicationFormat, value));
                    }
                    argIdentifier.Data.Value = hexResult;
                }
            }
            else
            {
                // Scalar example: UInt16 with 10 gives 000A.
                argIdentifier.Data.Value = ObtainHexString(argIdentifier.CommunicationFormat, argIdentifier.Data.Value);
            }

            return true;
        }

        public static DataValue[] ConvertArrayForWrite(ArgumentIdentifier argIdentifier, string alternativeValue = null)
        {
            // Calculates required length of string
            string strValue = alternativeValue != null ? alternativeValue : (string)argIdentifier.Data.Value;
            int charNeeded = 1;
            switch (argIdentifier.CommunicationFormat)
            {
                case CommunicationFormat.Nibble:
                    charNeeded = 1;
                    break;
                case CommunicationFormat.UInt8:
                    charNeeded = 2;
                    break;
                case CommunicationFormat.UInt16:
                    charNeeded = 4;
                    break;
                case CommunicationFormat.UInt32:
                    charNeeded = 8;
                    break;
            }
            // The text must hold exactly ArraySize items of fixed width, otherwise null is
            // returned: UInt16 with ArraySize 3 needs 12 characters. Formats not listed keep a
            // width of 1 but decode to 0.
            if (strValue.Length != charNeeded * argIdentifier.Data.ArraySize)
            {
                return null;
            }

            DataValue[] dataVal = new DataValue[argIdentifier.Data.ArraySize];
            int currIndex = 0;
            if (argIdentifier.CommunicationFormat == CommunicationFormat.Nibble)
            {
                // Undoes the pair swap of ConvertFromRead_HexString: "213" gives 1 and 2 from the
                // first pair, then the odd last digit gives 3.
                for (int i = 0; i + 1 < argIdentifier.Data.ArraySize; i += 2)
                {
                    string currFirst = strValue.Substring(currIndex, 1);
                    string currSecond = strValue.Substring(currIndex + 1, 1);
                    currIndex += 2;
                    dataVal[i] = new ULongValue(ObtainUlongFromHex(argIdentifier.CommunicationFormat, currSecond));
                    dataVal[i + 1] = new ULongValue(ObtainUlongFromHex(argIdentifier.CommunicationFormat, currFirst));
                }
                if (argIdentifier.Data.ArraySize % 2 != 0)
                {
                    dataVal[argIdentifier.Data.ArraySize - 1] = new ULongValue(ObtainUlongFromHex(argIdentifier.CommunicationFormat, strValue.Substring(strValue.Length - 1)));
                }
            }
            else
            {
                for (int i = 0; i < argIdentifier.Data.ArraySize; i++)
                {
                    // Fixed-width chunks: UInt8 "01FF" with ArraySize 2 gives 1 and 255.
                    string currValue = strValue.Substring(currIndex, charNeeded);
                    currIndex += charNeeded;
                    dataVal[i] = new ULongValue(ObtainUlongFromHex(argIdentifier.CommunicationFormat, currValue));
                }
            }

            return dataVal;
        }
    }
}
