using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;

namespace HMI.Core.Infrastructure
{
    /// <summary>
    /// Represents the base class for variable arguments.
    /// </summary>
    public abstract class ArgumentBase : MarshalByRefObject, IArgument
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="communicationId">Unique Id to control the communications.</param>
        /// <param name="defaultValue">Default value to initialize <see cref="IArgument"/>.</param>
        protected ArgumentBase(string communicationId, string defaultValue)
        {
            // A fresh Guid per instance, so Id never equals CommunicationId and two arguments
            // built from the same data still have different Ids.
            this.Id = Guid.NewGuid().ToString();
            this.Label = null;
            // Value and DefaultValue start equal, and IsModified stays false until a caller sets
            // it.
            this.Value = defaultValue;
            this.DefaultValue = defaultValue;
            this.Unit = null;
            this.ValuesDictionary = null;
            this.CommunicationId = communicationId;
            this.CommunicationFormat = CommunicationFormat.Unknown;
            this.ValueFormat = ValueFormat.Unknown;
            // -1 marks an argument that is not an array; ArgumentIdentifier copies it unchanged
            // into DataValue.ArraySize.
            this.ArraySize = -1;
            this.ErrorMessage = null;
            // Arguments start valid with no ErrorMessage, so validation has to clear IsValid
            // itself.
            this.IsValid = true;
            // New arguments start opted out of array Update, because ShallUpdate returns false
            // while this is true. A derived type or caller must clear it before values from
            // another array can be copied in.
            this.DoNotUpdate = true;
        }

        /// <inheritdoc />
        public override object InitializeLifetimeService()
        {
            // Returning null gives the remoting lease an infinite lifetime, so a proxy held in
            // another AppDomain is not cut off after the default lease expires.
            return null;
        }

        /// <summary>
        /// Gets and sets the Unique Id.
        /// </summary>
        public string Id { get; protected set; }

        /// <summary>
        /// Gets and sets the general tag of input argument e.g. Fixed_Current, Simulation etc.
        /// </summary>
        public string Label
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the Actual value to communicate with device.
        /// </summary>
        public string Value
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the default value to communicate with device.
        /// </summary>
        public string DefaultValue
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the unit to communicate with device.
        /// </summary>
        public string Unit
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and Protected set list of values either dictionary or key value pairs according to specific data model.
        /// </summary>
        public virtual IDictionary<string, KeyValuePair<string, string>> ValuesDictionary { get; protected set; }

        /// <summary>
        /// Gets and Sets Unique Id to link the item to real device item.
        /// </summary>
        public string CommunicationId { get; set; }

        /// <summary>
        /// Gets and Protected set to tell the communication format in case of Enumerator data type.
        /// </summary>
        public CommunicationFormat CommunicationFormat { get; protected set; }

        /// <summary>
        /// Gets and Protected set to tell the value format of the data to communicate with device.
        /// </summary>
        public ValueFormat ValueFormat { get; protected set; }

        /// <summary>
        /// Gets and Protected set to tell the size to communicate.
        /// </summary>
        public int ArraySize { get; protected set; }

        /// <summary>
        /// Gets and sets the error message in case of validation failure.
        /// </summary>
        public string ErrorMessage
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the validation status.
        /// </summary>
        public bool IsValid
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the datamodel visibility.
        /// </summary>
        public bool IsVisible
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the datamodel type e.g. Combobox, Numeric, Button etc.
        /// </summary>
        public ArgumentType ArgumentType
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and Sets the value displayed to end user.
        /// </summary>
        public virtual string DisplayValue { get; set; }

        /// <summary>
        /// Gets and sets Is value modified or still default value.
        /// </summary>
        public bool IsModified
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the help id to integrate with Fdt.
        /// </summary>
        public string HelpId
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the Datamodel comments to integrate with Fdt.
        /// </summary>
        public string Comment
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the timestamp of data.
        /// </summary>
        public DateTime TimeStamp { get; set; }

        /// <summary>
        /// Gets and sets is data model locked by other operation.
        /// </summary>
        public bool IsLocked { get; set; }

        /// <summary>
        /// Gets and sets the valid value ranges e.g 0,100 or AbsOnly
        /// </summary>
        public string Range { get; set; }

        /// <summary>
        /// Gets and sets the display format e.g min(0),max(7)
        /// </summary>
        public string DisplayFormat { get; set; }

        /// <summary>
        /// Gets and Sets the item classification flag
        /// </summary>
        public ItemClassification Classification { get; set; }

        /// <summary>
        /// Gets and Sets the arguments to check whether the argument updated or not.
        /// </summary>
        public bool DoNotUpdate { get; set; }
    }
}
