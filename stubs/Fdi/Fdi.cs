// Stand-in for the FDI client interfaces (Fdi, Fdi.DataTypes, Fdi.DeviceAccess, Fdi.Frame, Fdi.Dtm.Ui): only the
// types and members that 033 HMI.Runtime.FDI uses.
using System;
using System.Collections.Generic;
using System.Globalization;
using Fdi.DataTypes;
using Fdi.DeviceAccess;
using Fdi.Frame;

namespace Fdi
{
    public class FdiList<T> : List<T>
    {
        public FdiList()
        {
        }

        public FdiList(params T[] items) : base(items)
        {
        }
    }

    public class ProgressInfo
    {
        public ProgressInfo(int percent)
        {
            Percent = percent;
        }

        public int Percent { get; private set; }
    }
}

namespace Fdi.DataTypes
{
    public enum DataType
    {
        None, Boolean, Byte, SByte, Int16, UInt16, Int32, UInt32, Int64, UInt64, Integer, Float, Double, String,
        DateTime, TimeSpan, LocalizedText, EnumEntry
    }

    /// <summary>The access-right bits of a node, as the device reports them.</summary>
    [Flags]
    public enum AccessRight
    {
    }

    /// <summary>A value of a node attribute; the typed subclasses only fix the type of what they carry.</summary>
    public class DataValue
    {
        public DataValue(object value)
        {
            Value = value;
        }

        public object Value { get; private set; }
    }

    public class BooleanValue : DataValue { public BooleanValue(bool value) : base(value) { } }
    public class ByteValue : DataValue { public ByteValue(byte value) : base(value) { } }
    public class SByteValue : DataValue { public SByteValue(sbyte value) : base(value) { } }
    public class ShortValue : DataValue { public ShortValue(short value) : base(value) { } }
    public class UShortValue : DataValue { public UShortValue(ushort value) : base(value) { } }
    public class IntValue : DataValue { public IntValue(int value) : base(value) { } }
    public class UIntValue : DataValue { public UIntValue(uint value) : base(value) { } }
    public class LongValue : DataValue { public LongValue(long value) : base(value) { } }
    public class ULongValue : DataValue { public ULongValue(ulong value) : base(value) { } }
    public class FloatValue : DataValue { public FloatValue(float value) : base(value) { } }
    public class DoubleValue : DataValue { public DoubleValue(double value) : base(value) { } }
    public class StringValue : DataValue { public StringValue(string value) : base(value) { } }
    public class DateTimeValue : DataValue { public DateTimeValue(DateTime value) : base(value) { } }
    public class TimeSpanValue : DataValue { public TimeSpanValue(TimeSpan value) : base(value) { } }
    public class LocalizedTextValue : DataValue { public LocalizedTextValue(LocalizedText value) : base(value) { } }

    public class LocalizedText
    {
        public LocalizedText(string text, string locale)
        {
            Text = text;
            Locale = locale;
        }

        public string Text { get; private set; }

        public string Locale { get; private set; }
    }

    /// <summary>Engineering unit of a node.</summary>
    public class EUInfo
    {
        public EUInfo(LocalizedText displayName)
        {
            DisplayName = displayName;
        }

        public LocalizedText DisplayName { get; private set; }
    }

    public class EnumEntry
    {
    }
}

namespace Fdi.DeviceAccess
{
    /// <summary>Result code of an operation; Initialized is the good code, and codes from 0x80000000 on are bad.</summary>
    public enum StatusCode : uint
    {
        Initialized = 0,
        Bad = 0x80000000
    }

    public enum AttributeType
    {
        ATT_ACCESS_RIGHTS, ATT_ARRAY_DIMENSIONS, ATT_DATA_TYPE, ATT_ENUM_VALUES, ATT_HELP, ATT_EU_RANGE, ATT_LABEL,
        ATT_LOCKED, ATT_NAME, ATT_USER_ACCESS_RIGHTS, ATT_VALUE_RANK, Value, ScalingFactor, Unit,
        Label = ATT_LABEL
    }

    /// <summary>A node of the device model by its path, in the online (device) or offline (data set) view.</summary>
    public class NodeSpecifier
    {
        public NodeSpecifier(string nodePath, bool online)
        {
            NodePath = nodePath;
            Online = online;
        }

        public string NodePath { get; private set; }

        public bool Online { get; private set; }
    }

    public class InnerErrorInfo
    {
        public InnerErrorInfo(LocalizedText errorText)
        {
            ErrorText = errorText;
        }

        public LocalizedText ErrorText { get; private set; }
    }

    public class ReadSpecifier
    {
        public ReadSpecifier(NodeSpecifier node, AttributeType attribute)
        {
            Node = node;
            Attribute = attribute;
        }

        public NodeSpecifier Node { get; private set; }

        public AttributeType Attribute { get; private set; }
    }

    public class ReadResult
    {
        public ReadResult(DataValue value, StatusCode statusCode, InnerErrorInfo innerErrorInfo = null)
        {
            Value = value;
            StatusCode = statusCode;
            InnerErrorInfo = innerErrorInfo;
        }

        public DataValue Value { get; private set; }

        public StatusCode StatusCode { get; private set; }

        public InnerErrorInfo InnerErrorInfo { get; private set; }
    }

    public class WriteSpecifier
    {
        public WriteSpecifier(NodeSpecifier node, DataValue value)
        {
            Node = node;
            Value = value;
        }

        public NodeSpecifier Node { get; private set; }

        public DataValue Value { get; private set; }
    }

    public class WriteResult
    {
        public WriteResult(StatusCode resultCode, InnerErrorInfo innerErrorInfo = null)
        {
            ResultCode = resultCode;
            InnerErrorInfo = innerErrorInfo;
        }

        public StatusCode ResultCode { get; private set; }

        public InnerErrorInfo InnerErrorInfo { get; private set; }
    }

    public class BrowseResult
    {
        public BrowseResult(string nodePath, string name, string label)
        {
            NodePath = nodePath;
            Name = name;
            Label = label;
        }

        public string NodePath { get; private set; }

        public string Name { get; private set; }

        public string Label { get; private set; }
    }

    /// <summary>Identifies a subscription of the device model; equal only to itself.</summary>
    public class SubscriptionId
    {
    }

    public class MonitoredItemSpecifier
    {
        public MonitoredItemSpecifier(NodeSpecifier node, AttributeType attribute, uint clientHandle, uint samplingInterval)
        {
            Node = node;
            Attribute = attribute;
            ClientHandle = clientHandle;
            SamplingInterval = samplingInterval;
        }

        public NodeSpecifier Node { get; private set; }

        public AttributeType Attribute { get; private set; }

        public uint ClientHandle { get; private set; }

        public uint SamplingInterval { get; private set; }
    }

    public class ChangeNotificationData
    {
        public ChangeNotificationData(uint clientHandle, DataValue value, StatusCode statusCode, InnerErrorInfo innerErrorInfo = null)
        {
            ClientHandle = clientHandle;
            Value = value;
            StatusCode = statusCode;
            InnerErrorInfo = innerErrorInfo;
        }

        public uint ClientHandle { get; private set; }

        public DataValue Value { get; private set; }

        public StatusCode StatusCode { get; private set; }

        public InnerErrorInfo InnerErrorInfo { get; private set; }
    }

    public delegate void DataChangeCallback(SubscriptionId subscriptionId, FdiList<ChangeNotificationData> values);

    public interface IDeviceAccess
    {
        IDeviceModel DeviceModel { get; }

        IAccessControl AccessControl { get; }
    }

    public interface IDeviceModel
    {
        IAsyncResult BeginRead(FdiList<ReadSpecifier> specifiers, bool reserved, uint maxAge, AsyncCallback callback = null, object asyncState = null);

        FdiList<ReadResult> EndRead(IAsyncResult result);

        IAsyncResult BeginWrite(FdiList<WriteSpecifier> specifiers, bool reserved, AsyncCallback callback = null, object asyncState = null);

        FdiList<WriteResult> EndWrite(IAsyncResult result);

        IAsyncResult BeginBrowse(NodeSpecifier node, AsyncCallback callback = null, object asyncState = null);

        FdiList<BrowseResult> EndBrowse(IAsyncResult result);

        IAsyncResult BeginCreateSubscription(uint publishingInterval, DataChangeCallback dataChanged, AsyncCallback callback = null, object asyncState = null);

        SubscriptionId EndCreateSubscription(IAsyncResult result);

        IAsyncResult BeginSubscribe(SubscriptionId subscriptionId, FdiList<MonitoredItemSpecifier> items, AsyncCallback callback = null, object asyncState = null);

        void EndSubscribe(IAsyncResult result);

        IAsyncResult BeginDeleteSubscription(SubscriptionId subscriptionId, AsyncCallback callback = null, object asyncState = null);

        void EndDeleteSubscription(IAsyncResult result);
    }

    /// <summary>Locks a node for the writes of this client; the End calls throw when that is refused.</summary>
    public interface IAccessControl
    {
        IAsyncResult BeginInitLock(NodeSpecifier node, object lockOwner, AsyncCallback callback, object asyncState);

        void EndInitLock(IAsyncResult result);

        IAsyncResult BeginExitLock(NodeSpecifier node, AsyncCallback callback, object asyncState);

        void EndExitLock(IAsyncResult result);
    }
}

namespace Fdi.Frame
{
    public enum TraceEventTypes
    {
        Critical = 1, Error = 2, Warning = 4, Information = 8, Verbose = 16
    }

    public interface ITrace
    {
        void TraceEvent(TraceEventTypes eventType, string source, string message);
    }

    public interface IFrameUi
    {
        Ui.IProgressUi ShowProgress(string title, Ui.CancelEventHandler cancel);
    }

    public interface IFrame
    {
        ITrace Trace { get; }

        IFrameUi FrameUi { get; }
    }
}

namespace Fdi.Frame.Ui
{
    public delegate void CancelEventHandler();

    public interface IProgressUi
    {
        void UpdateProgress(ProgressInfo progress);

        void EndProgress(ProgressInfo progress);
    }
}

namespace Fdi.Dtm.Ui
{
    /// <summary>Marks the class of a UIP assembly that the frame creates.</summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = true)]
    public class UIPActivationClassAttribute : Attribute
    {
    }

    public enum Context
    {
        Offline, Online
    }

    public delegate void CloseMeRequestHandler();

    public delegate void ProgressCallback(ProgressInfo progress);

    public interface IApplicationSpecificActions
    {
    }

    public interface IStandardActions
    {
    }

    /// <summary>A UIP as the frame drives it: Init once, then BeginClose/EndClose when the frame closes it.</summary>
    public interface IDtmUiFunction
    {
        void Init(IDeviceAccess deviceAccess, IFrame frame, CloseMeRequestHandler closeMeRequestCallback, Context context,
            RegionInfo currentCountry, CultureInfo currentCulture);

        IAsyncResult BeginClose(ProgressCallback progress, AsyncCallback callback, object asyncState);

        void EndClose(IAsyncResult asyncResult);
    }
}
