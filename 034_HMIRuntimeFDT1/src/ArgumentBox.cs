/*
 * Wraps another IArgument and forwards every property to it, except Classification, which is a
 * constant. Each getter reads the wrapped value inside a lambda passed to SafeCall.GetValue,
 * together with the property name and an empty string. Each setter does the same through
 * SafeCall.SetValue. When a DebuggingArgument mirror exists, every read and every write also
 * copies the value into it. The mirror therefore holds the last value that passed through the box
 * in either direction, not necessarily the wrapped object's current value. The mirror is created
 * only by CreateDebuggingArgument, and calls to that method exist only in builds that define
 * DEBUG.
 */
using System.Collections.Generic;
using System.Diagnostics;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.Utils;

namespace HMI.Runtime.FDT1
{
    /// <summary>
    /// Marked serializable, so both fields below are serialized with the box, and the runtime types
    /// they hold must support that for serialization to succeed.
    /// </summary>
    [System.Serializable]
    public class ArgumentBox : IArgument
    {
        /// <summary>
        /// The wrapped argument that holds the real state. The constructor does not check it for
        /// null, so a null here first shows up when a property body dereferences it inside
        /// SafeCall.
        /// </summary>
        IArgument argument;

        /// <summary>
        /// Optional mirror of the values seen by this box. It stays null until
        /// CreateDebuggingArgument assigns it, which is why every forwarding body checks it before
        /// copying.
        /// </summary>
        DebuggingArgument ADebugArgument { get; set; }

        /// <summary>
        /// Stores only the reference, so the wrapped object is shared with the caller and changes
        /// made through either side are seen by both.
        /// </summary>
        public ArgumentBox(IArgument argument)
        {
            this.argument = argument;
        }

        /// <summary>
        /// Id has only a getter here. The value comes from the wrapped argument and, when the
        /// mirror exists, is written into it before being returned, so even a plain read changes
        /// the mirror.
        /// </summary>
        public string Id
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    string value = argument.Id;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Id = value;
                    }
                    return value;
                }, "Id", "");
            }
        }

        public string Label
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    // The wrapped value is read first and the mirror is updated second. If the
                    // wrapped getter throws, the mirror line is never reached and the mirror keeps
                    // its older value.
                    string value = argument.Label;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Label = value;
                    }
                    return value;
                }, "Label", "");
            }
            set
            {
                // The wrapped argument is written before the mirror. A throw from argument.Label
                // ends the lambda, so the mirror never shows a value the wrapped object did not
                // accept.
                SafeCall.SetValue((param) =>
                {
                    argument.Label = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Label = param;
                    }
                }, value, "Label", "");
            }
        }

        public string Value
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    // Example: if the wrapped Value is "12.5" and a mirror exists, this getter
                    // returns "12.5" and also leaves the mirror's Value at "12.5".
                    string value = argument.Value;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Value = value;
                    }
                    return value;
                }, "Value", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    // Example: setting Value to "7" passes "7" to SafeCall.SetValue as param,
                    // which is stored in the wrapped argument and then, if a mirror exists, in the
                    // mirror's Value.
                    argument.Value = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Value = param;
                    }
                }, value, "Value", "");
            }
        }

        public IDictionary<string, KeyValuePair<string, string>> ValuesDictionary
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    // Whatever instance the wrapped getter returns is handed on as it is. The
                    // caller and the mirror both get that same dictionary reference, and the box
                    // makes no copy of its entries.
                    IDictionary<string, KeyValuePair<string, string>> value = argument.ValuesDictionary;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.ValuesDictionary = value;
                    }
                    return value;
                }, "ValuesDictionary", "");
            }
        }

        public string DefaultValue
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    // DefaultValue is forwarded on its own. The box never copies it into Value, so
                    // resetting a value through the box means setting Value explicitly.
                    string value = argument.DefaultValue;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.DefaultValue = value;
                    }
                    return value;
                }, "DefaultValue", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.DefaultValue = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.DefaultValue = param;
                    }
                }, value, "DefaultValue", "");
            }
        }

        public string Unit
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    string value = argument.Unit;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Unit = value;
                    }
                    return value;
                }, "Unit", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.Unit = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Unit = param;
                    }
                }, value, "Unit", "");
            }
        }

        public string CommunicationId
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    string value = argument.CommunicationId;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.CommunicationId = value;
                    }
                    return value;
                }, "CommunicationId", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.CommunicationId = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.CommunicationId = param;
                    }
                }, value, "CommunicationId", "");
            }
        }

        /// <summary>
        /// Like Id, ValuesDictionary, ValueFormat and ArraySize, this property has only a getter
        /// here. Through this box it can be read and mirrored but not changed.
        /// </summary>
        public CommunicationFormat CommunicationFormat
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    CommunicationFormat value = argument.CommunicationFormat;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.CommunicationFormat = value;
                    }
                    return value;
                }, "CommunicationFormat", "");
            }
        }

        public ValueFormat ValueFormat
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    ValueFormat value = argument.ValueFormat;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.ValueFormat = value;
                    }
                    return value;
                }, "ValueFormat", "");
            }
        }

        public int ArraySize
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    // For value types such as this int, the bools and TimeStamp, the mirror
                    // receives its own copy of the value rather than a link to the wrapped object.
                    int value = argument.ArraySize;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.ArraySize = value;
                    }
                    return value;
                }, "ArraySize", "");
            }
        }

        public string ErrorMessage
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    // ErrorMessage and IsValid are forwarded independently. The box does not set
                    // either one when the other changes.
                    string value = argument.ErrorMessage;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.ErrorMessage = value;
                    }
                    return value;
                }, "ErrorMessage", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.ErrorMessage = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.ErrorMessage = param;
                    }
                }, value, "ErrorMessage", "");
            }
        }

        public bool IsValid
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    bool value = argument.IsValid;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.IsValid = value;
                    }
                    return value;
                }, "IsValid", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.IsValid = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.IsValid = param;
                    }
                }, value, "IsValid", "");
            }
        }

        public bool IsVisible
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    bool value = argument.IsVisible;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.IsVisible = value;
                    }
                    return value;
                }, "IsVisible", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.IsVisible = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.IsVisible = param;
                    }
                }, value, "IsVisible", "");
            }
        }

        public ArgumentType ArgumentType
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    ArgumentType value = argument.ArgumentType;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.ArgumentType = value;
                    }
                    return value;
                }, "ArgumentType", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.ArgumentType = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.ArgumentType = param;
                    }
                }, value, "ArgumentType", "");
            }
        }

        public string DisplayValue
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    string value = argument.DisplayValue;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.DisplayValue = value;
                    }
                    return value;
                }, "DisplayValue", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    // DisplayValue and Value travel separately. Setting one through the box leaves
                    // the other unchanged, both in the wrapped argument and in the mirror.
                    argument.DisplayValue = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.DisplayValue = param;
                    }
                }, value, "DisplayValue", "");
            }
        }

        public bool IsModified
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    bool value = argument.IsModified;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.IsModified = value;
                    }
                    return value;
                }, "IsModified", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    // IsModified is forwarded like any other property. The box never sets it by
                    // itself when Value or another property changes.
                    argument.IsModified = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.IsModified = param;
                    }
                }, value, "IsModified", "");
            }
        }

        public string HelpId
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    string value = argument.HelpId;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.HelpId = value;
                    }
                    return value;
                }, "HelpId", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.HelpId = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.HelpId = param;
                    }
                }, value, "HelpId", "");
            }
        }

        public string Comment
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    string value = argument.Comment;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Comment = value;
                    }
                    return value;
                }, "Comment", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.Comment = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Comment = param;
                    }
                }, value, "Comment", "");
            }
        }

        public System.DateTime TimeStamp
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    System.DateTime value = argument.TimeStamp;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.TimeStamp = value;
                    }
                    return value;
                }, "TimeStamp", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    // The timestamp is stored exactly as given. The box does not stamp the current
                    // time when other properties change.
                    argument.TimeStamp = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.TimeStamp = param;
                    }
                }, value, "TimeStamp", "");
            }
        }

        public bool IsLocked
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    bool value = argument.IsLocked;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.IsLocked = value;
                    }
                    return value;
                }, "IsLocked", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    // IsLocked is only forwarded. While it is true, the box still forwards every
                    // setter, including Value.
                    argument.IsLocked = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.IsLocked = param;
                    }
                }, value, "IsLocked", "");
            }
        }

        public string Range
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    // Range is passed through as an unparsed string. The box does not check Value
                    // against it.
                    string value = argument.Range;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Range = value;
                    }
                    return value;
                }, "Range", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.Range = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.Range = param;
                    }
                }, value, "Range", "");
            }
        }

        /// <summary>
        /// Unlike the other members, this is not forwarded. The box always reports Cannot_Write,
        /// whatever the wrapped argument's own Classification is, and the mirror is not touched.
        /// </summary>
        public ItemClassification Classification
        {
            get { return ItemClassification.Cannot_Write; }
        }

        public bool DoNotUpdate
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    // DoNotUpdate is only reported. The box does not consult it before forwarding
                    // any setter, so writes still reach the wrapped argument while it is true.
                    bool value = argument.DoNotUpdate;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.DoNotUpdate = value;
                    }
                    return value;
                }, "DoNotUpdate", "");
            }
            set
            {
                SafeCall.SetValue((param) =>
                {
                    argument.DoNotUpdate = param;
                    if (ADebugArgument != null)
                    {
                        ADebugArgument.DoNotUpdate = param;
                    }
                }, value, "DoNotUpdate", "");
            }
        }

        /// <summary>
        /// Calls to this method are kept only when the calling code is built with DEBUG defined.
        /// Otherwise ADebugArgument remains null and every mirror branch is skipped.
        /// </summary>
        [Conditional("DEBUG")]
        void CreateDebuggingArgument()
        {
            // Passes this box to the mirror's constructor. From then on, each property read or
            // write through the box also fills the matching mirror property.
            ADebugArgument = new DebuggingArgument(this);
        }
    }
}
