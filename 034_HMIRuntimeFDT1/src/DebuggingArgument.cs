/*
 * Holds plain auto-property copies of IArgument values and has no logic of its own. ArgumentBox
 * fills it one property at a time as values pass through, and CopyProperties fills all of them at
 * once from any IArgument.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDT1
{
    [System.Serializable]
    public class DebuggingArgument : IArgument
    {
        public DebuggingArgument()
        {
        }

        /// <summary>
        /// Leaves every property at its default. Values arrive only through the setters or
        /// CopyProperties.
        /// </summary>
        public DebuggingArgument(IArgument argument)
        {
        }

        public string Id { get; set; }

        public string Label { get; set; }

        public string Value { get; set; }

        public IDictionary<string, KeyValuePair<string, string>> ValuesDictionary
        {
            get;
            set;
        }

        public string DefaultValue { get; set; }

        public string Unit { get; set; }

        public string CommunicationId { get; set; }

        public CommunicationFormat CommunicationFormat { get; set; }

        public ValueFormat ValueFormat { get; set; }

        public int ArraySize { get; set; }

        public string ErrorMessage { get; set; }

        public bool IsValid { get; set; }

        public bool IsVisible { get; set; }

        public ArgumentType ArgumentType { get; set; }

        public string DisplayValue { get; set; }

        public bool IsModified { get; set; }

        public string HelpId { get; set; }

        public string Comment { get; set; }

        public DateTime TimeStamp { get; set; }

        public bool IsLocked { get; set; }

        public string Range { get; set; }
        /// <summary>
        /// This is fixed in the same way as ArgumentBox.Classification, so CopyProperties has
        /// nothing to copy for it.
        /// </summary>
        public ItemClassification Classification { get { return ItemClassification.Cannot_Write; } }
        public bool DoNotUpdate { get; set; }

        /// <summary>
        /// Calls exist only where the caller is built with DEBUG defined. Each source property is
        /// read once, so if the source is an ArgumentBox with a mirror, these reads also update
        /// that box's mirror.
        /// </summary>
        [Conditional("DEBUG")]
        public void CopyProperties(IArgument argument)
        {
            Id = argument.Id;
            Label = argument.Label;
            Value = argument.Value;
            // Stores the reference the source returns, not a copy of its entries.
            ValuesDictionary = argument.ValuesDictionary;
            DefaultValue = argument.DefaultValue;
            Unit = argument.Unit;
            CommunicationId = argument.CommunicationId;
            CommunicationFormat = argument.CommunicationFormat;
            ValueFormat = argument.ValueFormat;
            ArraySize = argument.ArraySize;
            ErrorMessage = argument.ErrorMessage;
            IsValid = argument.IsValid;
            IsVisible = argument.IsVisible;
            ArgumentType = argument.ArgumentType;
            DisplayValue = argument.DisplayValue;
            IsModified = argument.IsModified;
            HelpId = argument.HelpId;
            Comment = argument.Comment;
            TimeStamp = argument.TimeStamp;
            IsLocked = argument.IsLocked;
            Range = argument.Range;
            DoNotUpdate = argument.DoNotUpdate;
        }
    }
}
