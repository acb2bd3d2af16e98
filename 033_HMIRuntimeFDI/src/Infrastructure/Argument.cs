/*
 * Wraps an FDI node as a host argument. Value, CommunicationId and Unit read and write through the
 * wrapped node, while the default value, formats, flags and display data are kept on the wrapper
 * itself. The typed accessors derive ints and doubles from the string Value or DefaultValue, and
 * an empty string gives 0. A wrapper can take an existing node as found, or build a fresh default
 * node from a communication id plus a default value, formats and array size.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDI.Infrastructure
{
    public class Argument : IArgument
    {
        /// <summary>
        /// Held by reference, so the FDI write path reaches the same node through
        /// ArgumentExtensions and sees every change made through Value.
        /// </summary>
        private readonly IFdiNode encapsulated;
        /// <summary>
        /// Number format used by the double getters. Each constructor sets it to en-US, so '.' is
        /// the decimal separator they accept.
        /// </summary>
        private CultureInfo culture;
        private string label;

        /// <summary>
        /// Wraps an existing node as it is. DefaultValue, the formats and the label are left unset,
        /// and DoNotUpdate stays false.
        /// </summary>
        public Argument(IFdiNode encapsulated)
        {
            this.Id = Guid.NewGuid().ToString();
            this.encapsulated = encapsulated;
            this.culture = new CultureInfo("en-US");
            this.IsValid = true;
        }

        /// <summary>
        /// Creates a default FdiNode named by communicationId, typed as String with IsDefault set.
        /// Both Value and DefaultValue are seeded from defaultValue, and DoNotUpdate is set to
        /// true.
        /// </summary>
        public Argument(CultureInfo culture, string communicationId, string defaultValue = "", CommunicationFormat commFormat = CommunicationFormat.UInt8, ValueFormat valueFormat = ValueFormat.Unknown, int arraySize = -1)
        {
            this.Id = Guid.NewGuid().ToString();
            this.encapsulated = new FdiNode(communicationId);
            this.culture = new CultureInfo("en-US");
            this.Value = defaultValue;
            this.DefaultValue = defaultValue;
            this.CommunicationFormat = commFormat;
            this.ValueFormat = valueFormat;
            this.ArraySize = arraySize;
            this.IsValid = true;
            this.DoNotUpdate = true;
        }

        /// <summary>
        /// Same as the previous constructor, but it also stores the label.
        /// </summary>
        public Argument(CultureInfo culture, string communicationId, string label, string defaultValue, CommunicationFormat commFormat = CommunicationFormat.UInt8, ValueFormat valueFormat = ValueFormat.Unknown, int arraySize = -1)
        {
            this.Id = Guid.NewGuid().ToString();
            this.encapsulated = new FdiNode(communicationId);
            this.culture = new CultureInfo("en-US");
            this.label = label;
            this.Value = defaultValue;
            this.DefaultValue = defaultValue;
            this.CommunicationFormat = commFormat;
            this.ValueFormat = valueFormat;
            this.ArraySize = arraySize;
            this.IsValid = true;
            this.DoNotUpdate = true;
        }

        /// <summary>
        /// Lets ArgumentExtensions hand the wrapped node to the FDI layer.
        /// </summary>
        internal IFdiNode Encapsulated
        {
            get { return this.encapsulated; }
        }

        public string Id { get; protected set; }

        public string Label
        {
            get { return label; }
            set { label = value; }
        }

        public string Value
        {
            get
            {
                // A node without a value reads as an empty string, which the typed getters then
                // turn into 0.
                if (this.encapsulated.Value == null)
                {
                    return "";
                }

                return this.encapsulated.Value.ToString();
            }
            set { this.encapsulated.Value = value; }
        }

        public int ValueAsInt
        {
            get
            {
                // An empty string gives 0. Any other text must be an integer in the current
                // culture, or Int32.Parse throws.
                if (this.Value.Length > 0)
                {
                    return Int32.Parse(this.Value);
                }

                return 0;
            }
            set { this.encapsulated.Value = value.ToString(); }
        }

        public double ValueAsDouble
        {
            get
            {
                if (this.Value.Length > 0)
                {
                    // Commas become dots before parsing with the en-US format, so '3,5' and '3.5'
                    // both give 3.5. This also lets a value written by the setter under a
                    // comma-decimal current culture read back.
                    return double.Parse(this.Value.Replace(",", "."), NumberStyles.Any, this.culture.NumberFormat);
                }

                return 0;
            }
            set { this.encapsulated.Value = value.ToString(); }
        }

        public string DefaultValue { get; set; }

        public int DefaultValueAsInt
        {
            get
            {
                if (this.DefaultValue.Length > 0)
                {
                    // Same rules as ValueAsInt, applied to DefaultValue.
                    return Int32.Parse(this.DefaultValue);
                }

                return 0;
            }
            set { this.DefaultValue = value.ToString(); }
        }

        public double DefaultValueAsDouble
        {
            get
            {
                if (this.DefaultValue.Length > 0)
                {
                    // Same comma-to-dot parsing as ValueAsDouble.
                    return double.Parse(this.DefaultValue.Replace(",", "."), NumberStyles.Any, this.culture.NumberFormat);
                }

                return 0;
            }
            set { this.DefaultValue = value.ToString(); }
        }

        public string CommunicationId
        {
            // Comes from the node's Name. The setter ignores the value it is given.
            get { return this.encapsulated.Name; }
            set { }
        }

        public string Unit
        {
            get 
            { 
                // A node without engineering units reports an empty unit. Otherwise the unit's
                // display text is used.
                if(this.encapsulated.EngineeringUnits == null)
                {
                    return "";
                }
                else
                {
                    return this.encapsulated.EngineeringUnits.DisplayName.Text;
                }
            }
            set { }
        }

        public string ErrorMessage { get; set; }

        public CommunicationFormat CommunicationFormat { get; internal set; }

        public ValueFormat ValueFormat { get; internal set; }

        public int ArraySize { get; internal set; }

        public IDictionary<string, KeyValuePair<string, string>> ValuesDictionary { get; }

        public bool IsValid { get; set; }

        public ArgumentType ArgumentType { get; set; }

        public string DisplayValue { get; set; }

        public bool IsModified { get; set; }

        public string HelpId { get; set; }

        public string Comment { get; set; }

        public DateTime TimeStamp { get; set; }

        /// <summary>
        /// Explicit implementation that forwards to the public ArgumentType property.
        /// </summary>
        ArgumentType IArgument.ArgumentType
        {
            get { return this.ArgumentType; }
            set { this.ArgumentType = value; }
        }

        public bool IsLocked { get; set; }

        public bool IsVisible { get; set; }

        public string Range { get; set; }

        public ItemClassification Classification
        {
            // Every argument reports no classification.
            get { return ItemClassification.NONE; }
        }

        /// <summary>
        /// Set to true by the two id-based constructors.
        /// </summary>
        public bool DoNotUpdate { get; set; }
    }
}
