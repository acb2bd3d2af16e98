/*
 * Describes one argument of a private function as the DTM exposes it: its value as text, as an
 * integer and as a double, its display and device details, and four bit-flag enums for parameters,
 * tree items, directories and separators.
 */
using System;

namespace MIDETRA.DTM.PrivateFunctions
{
    /// <summary>
    /// One argument of a private function: a DTM parameter with its value, display and flags.
    /// </summary>
    public interface IFunctionArgument
    {
        string Name { get; }
        string ID { get; }
        string Value { get; set; }
        /// <summary>
        /// Value and IntValue can be set, but DoubleValue can only be read.
        /// </summary>
        int IntValue { get; set; }
        double DoubleValue { get; }
        string DefaultValue { get; }
        string Unit { get; }
        string Edit { get; }
        string Conversion { get; }
        string CommunicationItem { get; }
        string[] RawDisplayList { get; }
        TArgumentClass Class { get; }
        TParameterFlags ParameterFlags { get; set; }
        TTreeItemFlags TreeItemFlags { get; set; }
    }

    public enum TArgumentClass
    {
        edit,
        combo
    }

    [Flags]
    public enum TParameterFlags
    {
        /// <summary>
        /// Each flag is one bit, so flags combine with |; for example, acVisible | acReadable |
        /// acWriteable gives 0x0D.
        /// </summary>
        acVisible = 0x01,
        acLocked = 0x02,
        acReadable = 0x04,
        acWriteable = 0x08,
        acInvalid = 0x10,
        acModified = 0x20,
        acNonPersistent = 0x40
    }

    [Flags]
    public enum TTreeItemFlags
    {
        tiVisible = 0x01,
        tiLocked = 0x02,
        tiReadable = 0x04,
        tiWriteable = 0x08,
        eAdvancedHintFlag = 0x10,
        eHiddenHintFlag = 0x20
    }

    [Flags]
    public enum TDirectoryFlags
    {
        dirVisible = 0x01,
        dirLocked = 0x02,
        dirReadable = 0x04,
        dirWriteable = 0x08,
        dirIndividual = 0x10
    }

    [Flags]
    public enum TSeparatorFlags
    {
        seVisible = 0x01
    }
}
