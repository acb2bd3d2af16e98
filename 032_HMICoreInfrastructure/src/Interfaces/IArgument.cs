using HMI.Core.Infrastructure.Enumerations;
using System;
using System.Collections.Generic;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents an input arguments
    /// </summary>
    public interface IArgument
    {
        /// <summary>
        /// Gets Unique Id.
        /// </summary>
        string Id { get; }

        /// <summary>
        /// Gets and sets General tag of input argument e.g. Fixed_Current, Simulation etc.
        /// </summary>
        string Label { get; set; }

        /// <summary>
        /// Gets and sets Actual value to communicate with device.
        /// </summary>
        string Value { get; set; }

        /// <summary>
        /// Gets Collection of values either dictionary or key value pairs according to specific datamodel.
        /// </summary>
        IDictionary<string, KeyValuePair<string, string>> ValuesDictionary { get; }

        /// <summary>
        /// Gets and sets default value to communicate with device.
        /// </summary>
        string DefaultValue { get; set; }

        /// <summary>
        /// Gets and sets Unit to communicate with device.
        /// </summary>
        string Unit { get; set; }

        /// <summary>
        /// Gets and sets unique Id to link the item to real device item.
        /// </summary>
        string CommunicationId { get; set; }

        /// <summary>
        /// Gets the communication format in case of Enumerator data type.
        /// </summary>
        CommunicationFormat CommunicationFormat { get; }

        /// <summary>
        /// Gets the value format of the data to communicate with device.
        /// </summary>
        ValueFormat ValueFormat { get; }

        /// <summary>
        /// Gets the size to communicate.
        /// </summary>
        int ArraySize { get; }

        /// <summary>
        /// Gets and sets the error message in case of validation failure.
        /// </summary>
        string ErrorMessage { get; set; }

        /// <summary>
        /// Gets and sets the validation status
        /// </summary>
        bool IsValid { get; set; }

        /// <summary>
        /// Gets and sets the datamodel visibility.
        /// </summary>
        bool IsVisible { get; set; }

        /// <summary>
        /// Gets and sets the datamodel type
        /// </summary>
        ArgumentType ArgumentType { get; set; }

        /// <summary>
        /// Gets and Sets value displayed to end user.
        /// </summary>
        string DisplayValue { get; set; }

        /// <summary>
        /// Gets and sets Is value modified or still default value.
        /// </summary>
        bool IsModified { get; set; }

        /// <summary>
        /// Gets and sets the help id to integrate with FDT
        /// </summary>
        string HelpId { get; set; }

        /// <summary>
        /// Gets and sets the Datamodel comments to integrate with FDT
        /// </summary>
        string Comment { get; set; }

        /// <summary>
        /// Gets and sets the timestamp of data.
        /// </summary>
        DateTime TimeStamp { get; set; }

        /// <summary>
        /// Gets and sets Is data model locked by other operation.
        /// </summary>
        bool IsLocked { get; set; }

        /// <summary>
        /// Gets and sets valid value ranges e.g 0,100 or AbsOnly
        /// </summary>
        string Range { get; set; }

        /// <summary>
        /// Gets the item classification
        /// </summary>
        ItemClassification Classification { get; }

        /// <summary>
        /// Gets or sets the arguments to check whether the argument updated or not.
        /// </summary>
        bool DoNotUpdate { get; set; }
    }
}
