/*
 * Maps a flat array of HART plugin arguments onto a conversion-table edit contract by fixed
 * positions. The table class splits the array into sub-blocks. Each sub-block is a wrapper built
 * lazily at its own distance from the table's base offset, and the IHartTable members expose them.
 * The communication block holds the add, delete and write parameters and is the single object
 * behind all three table-editing interfaces. Table items pair a raw argument with an adjusted
 * argument, so each row reads as a sensor value and an output value.
 */
using System.Collections.Generic;
using ConversionPlugin.Contract;
using ConversionPlugin.Contract.HART;
using HMI.Core.Infrastructure.ContractGeneration;
using HMI.Core.Infrastructure.Interfaces;

namespace VALMERIA
{
    /// <summary>
    /// Root of the layout; every sub-block position is relative to Offset, so two instances over
    /// the same array with different offsets address separate regions. Block starts are unit input
    /// at Offset, unit output at +4, entries at +22, communication at +123, special communication
    /// at +142 and device identification at +144.
    /// </summary>
    public class STRUCT_ConversionEdit_Table_PluginArguments : ContractBase, IHartTable, ITable
    {
        /// <summary>
        /// Backing caches for the lazy getters below; each stays null until its getter first runs,
        /// then holds the one wrapper that later reads return.
        /// </summary>
        public STRUCT_ConversionEdit_Table_UnitTables_Input _STRUCT_ConversionEdit_Table_UnitTables_Input;
        public STRUCT_ConversionEdit_Table_UnitTables_Output _STRUCT_ConversionEdit_Table_UnitTables_Output;
        public STRUCT_ConversionEdit_Table_Entries _STRUCT_ConversionEdit_Table_Entries;
        public STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter _STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter;
        public STRUCT_ConversionEdit_Communication_Special_Parameter _STRUCT_ConversionEdit_Communication_Special_Parameter;
        public STRUCT_ConversionEdit_Device_Identification _STRUCT_ConversionEdit_Device_Identification;

        /// <summary>
        /// Reads through the lazy getter rather than the field, so the communication block is
        /// created on first use here too.
        /// </summary>
        public STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter Communication
        {
            get { return STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter; }
        }

        public STRUCT_ConversionEdit_Communication_Special_Parameter CommunicationSpecial
        {
            get { return STRUCT_ConversionEdit_Communication_Special_Parameter; }
        }

        /// <summary>
        /// Base index into Arguments; set once in the constructor and added to every block offset,
        /// and indices are only resolved when a getter runs, never at construction.
        /// </summary>
        public int Offset { get; }

        public STRUCT_ConversionEdit_Table_PluginArguments(IArgument[] arguments, IEnvironment environment, int offset) : base(arguments, environment)
        {
            Offset = offset;
        }

        public STRUCT_ConversionEdit_Table_UnitTables_Input STRUCT_ConversionEdit_Table_UnitTables_Input
        {
            // The ?? assignment builds the wrapper only on the first read and reuses it
            // afterwards; the input block shares the table's own base index.
            get { return _STRUCT_ConversionEdit_Table_UnitTables_Input ?? (_STRUCT_ConversionEdit_Table_UnitTables_Input = new STRUCT_ConversionEdit_Table_UnitTables_Input(Arguments, Environment, Offset)); }
        }

        public STRUCT_ConversionEdit_Table_UnitTables_Output STRUCT_ConversionEdit_Table_UnitTables_Output
        {
            get { return _STRUCT_ConversionEdit_Table_UnitTables_Output ?? (_STRUCT_ConversionEdit_Table_UnitTables_Output = new STRUCT_ConversionEdit_Table_UnitTables_Output(Arguments, Environment, Offset + 4)); }
        }

        public STRUCT_ConversionEdit_Table_Entries STRUCT_ConversionEdit_Table_Entries
        {
            // Entries begin 22 slots in; with Offset 10 they start at Arguments[32], and the next
            // block starts at index 133, so this block owns slots +22 through +122.
            get { return _STRUCT_ConversionEdit_Table_Entries ?? (_STRUCT_ConversionEdit_Table_Entries = new STRUCT_ConversionEdit_Table_Entries(Arguments, Environment, Offset + 22)); }
        }

        public STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter
        {
            // Example: with Offset 10 this block starts at Arguments[133], so its device-variable
            // select is Arguments[134] and its value-pair count is Arguments[135].
            get { return _STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter ?? (_STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter = new STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter(Arguments, Environment, Offset + 123)); }
        }

        public STRUCT_ConversionEdit_Communication_Special_Parameter STRUCT_ConversionEdit_Communication_Special_Parameter
        {
            get { return _STRUCT_ConversionEdit_Communication_Special_Parameter ?? (_STRUCT_ConversionEdit_Communication_Special_Parameter = new STRUCT_ConversionEdit_Communication_Special_Parameter(Arguments, Environment, Offset + 142)); }
        }

        public STRUCT_ConversionEdit_Device_Identification STRUCT_ConversionEdit_Device_Identification
        {
            get { return _STRUCT_ConversionEdit_Device_Identification ?? (_STRUCT_ConversionEdit_Device_Identification = new STRUCT_ConversionEdit_Device_Identification(Arguments, Environment, Offset + 144)); }
        }

        //IHartTable
        public IEnumerable<ITableEntry> ReadingEntries
        {
            // Reading and writing share one item collection, so the rows that are read are the
            // same objects used for writing.
            get { return STRUCT_ConversionEdit_Table_Entries.Items; }
        }

        public IEnumerable<ITableEntry> WritingEntries
        {
            get { return STRUCT_ConversionEdit_Table_Entries.Items; }
        }

        public IAddTableEntry AddEntry
        {
            // Add, delete and write all resolve to the same communication object, because it
            // implements all three interfaces.
            get { return Communication; }
        }

        public IDeleteTableEntries DeleteEntries
        {
            get { return Communication; }
        }

        public IWriteTableEntries WriteEntries
        {
            get { return Communication; }
        }

        public IArgument DeviceVariableCode
        {
            // Comes from the information select at communication +1, unlike the communication
            // block's own DeviceVariableCode, which reads the delete select at +10.
            get { return Communication.ConversionTableInformation_SelectDeviceVariable; }
        }

        public IArgument ReadingEntryCount
        {
            get { return Communication.ConversionTableInformation_HMI_ActalNumberOfValuePairs; }
        }

        public IArgument WritingEntryCount
        {
            // Same argument as ReadingEntryCount; both report the actual number of value pairs.
            get { return Communication.ConversionTableInformation_HMI_ActalNumberOfValuePairs; }
        }

        public int WritingEntryCount_ZeroValue
        {
            // Fixed at zero for every instance.
            get { return 0; }
        }

        public int MaxEntryCount
        {
            // Capacity is the length of the entries array, not the current count, which comes from
            // the value-pair argument.
            get { return STRUCT_ConversionEdit_Table_Entries.Items.Length; }
        }

        public IArgument SensorUnit
        {
            get { return Communication.ConversionTableInformation_HMI_RawUnitClassAndCode; }
        }

        public IArgument OutputUnit
        {
            get { return Communication.ConversionTableInformation_HMI_AdjustedUnitClassAndCode; }
        }

        public IArgument IsValid
        {
            // The only member read from the special communication block at Offset + 142; the other
            // members here come from the standard communication block or the entries.
            get { return CommunicationSpecial.ConversionTableInformation_HMI_FlagConversionTableValid; }
        }

        public IArgument IsActive
        {
            get { return Communication.ConversionTableInformation_HMI_SwitchConversionTableActive; }
        }
    }

    /// <summary>
    /// Named view of 19 consecutive arguments, Offset through Offset + 18, holding the information
    /// fields and the add, delete and write parameters.
    /// </summary>
    public class STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter : ContractBase, IAddTableEntry, ITableEntry, IDeleteTableEntries, IWriteTableEntries
    {
        public int Offset { get; }

        public STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter(IArgument[] arguments, IEnvironment environment, int offset) : base(arguments, environment)
        {
            Offset = offset;
        }

        public IArgument COM_INFORMATION_AND_WRITE_START
        {
            get { return Arguments[Offset]; }
        }

        public IArgument ConversionTableInformation_SelectDeviceVariable
        {
            get { return Arguments[Offset + 1]; }
        }

        public IArgument ConversionTableInformation_HMI_ActalNumberOfValuePairs
        {
            get { return Arguments[Offset + 2]; }
        }

        public IArgument AddTableValue_ConversionTableEntry_Index
        {
            get { return Arguments[Offset + 3]; }
        }

        public IArgument AddTableValue_ConversionTableEntry_RawValue_ClassificationAndUnitCode
        {
            get { return Arguments[Offset + 4]; }
        }

        public IArgument AddTableValue_ConversionTableEntry_RawValue
        {
            get { return Arguments[Offset + 5]; }
        }

        public IArgument AddTableValue_ConversionTableEntry_AdjustedValue_ClassificationAndUnitCode
        {
            get { return Arguments[Offset + 6]; }
        }

        public IArgument AddTableValue_ConversionTableEntry_AdjustedValue
        {
            get { return Arguments[Offset + 7]; }
        }

        public IArgument ConversionTableInformation_HMI_RawUnitClassAndCode
        {
            get { return Arguments[Offset + 8]; }
        }

        public IArgument ConversionTableInformation_HMI_AdjustedUnitClassAndCode
        {
            get { return Arguments[Offset + 9]; }
        }

        public IArgument DeleteTableValue_SelectDeviceVariableForDelete
        {
            get { return Arguments[Offset + 10]; }
        }

        public IArgument DeleteTableValue_ConversionTableEntry_Index
        {
            get { return Arguments[Offset + 11]; }
        }

        public IArgument DeleteTableValue_NumberOfConversionTableEntriesToDelete
        {
            get { return Arguments[Offset + 12]; }
        }

        public IArgument ConversionTableValues_RawValue_ClassificationAndUnitCode_Info
        {
            get { return Arguments[Offset + 13]; }
        }

        public IArgument ConversionTableValues_AdjustedValue_ClassificationAndUnitCode_Info
        {
            get { return Arguments[Offset + 14]; }
        }

        public IArgument ConversionTableValues_ActualNumberOfUsedConversionValuePairs_Info
        {
            get { return Arguments[Offset + 15]; }
        }

        public IArgument Refresh { get; }

        /// <summary>
        /// Slots +16 and +17 sit between the info fields and the active switch, which is the last
        /// slot at +18; inserting a field would shift every later index.
        /// </summary>
        public IArgument ParameterForWet_DV2_Value
        {
            get { return Arguments[Offset + 16]; }
        }

        public IArgument ParameterForWet_DV2_ClassificationAnd
        {
            get { return Arguments[Offset + 17]; }
        }

        public IArgument ConversionTableInformation_HMI_SwitchConversionTableActive
        {
            get { return Arguments[Offset + 18]; }
        }

        //IAddTableEntry
        public IArgument Index
        {
            get { return AddTableValue_ConversionTableEntry_Index; }
        }

        public ITableEntry Entry
        {
            // The entry to add is this object itself; its SensorValue and OutputValue map to the
            // add raw and adjusted values at +5 and +7.
            get { return this; }
        }

        public IArgument SensorValue
        {
            get { return AddTableValue_ConversionTableEntry_RawValue; }
        }

        public IArgument OutputValue
        {
            get { return AddTableValue_ConversionTableEntry_AdjustedValue; }
        }

        public IArgument DeviceVariableCode
        {
            // Listed with the add-entry members, but it returns the delete device-variable select
            // at +10, not the information select at +1.
            get { return DeleteTableValue_SelectDeviceVariableForDelete; }
        }

        //IDeleteTableEntries
        public IArgument StartIndex
        {
            // A delete covers Count entries starting at StartIndex; both come from the delete
            // parameters at +11 and +12.
            get { return DeleteTableValue_ConversionTableEntry_Index; }
        }

        public IArgument Count
        {
            get { return DeleteTableValue_NumberOfConversionTableEntriesToDelete; }
        }

        //IWriteTableEntries
        public IArgument SensorUnitInfo
        {
            // The write info fields at +13 to +15 are separate from the information fields at +8,
            // +9 and +2, which the table exposes as units and reading count.
            get { return ConversionTableValues_RawValue_ClassificationAndUnitCode_Info; }
        }

        public IArgument OutputInfoUnit
        {
            get { return ConversionTableValues_AdjustedValue_ClassificationAndUnitCode_Info; }
        }

        public IArgument EntryCountInfo
        {
            get { return ConversionTableValues_ActualNumberOfUsedConversionValuePairs_Info; }
        }
    }

    /// <summary>
    /// Standalone row that needs no offset; it only wraps the two arguments handed to its
    /// constructor.
    /// </summary>
    public class STRUCT_ConversionEdit_Table_Entries_Item : ITableEntry
    {
        //ITableEntry
        public IArgument SensorValue
        {
            // The sensor side of a row is the raw value and the output side is the adjusted value,
            // the same pairing used for add entries.
            get { return RawValue; }
        }

        public IArgument OutputValue
        {
            get { return AdjustedValue; }
        }

        public STRUCT_ConversionEdit_Table_Entries_Item(IArgument RawValue, IArgument AdjustedValue)
        {
            this.RawValue = RawValue;
            this.AdjustedValue = AdjustedValue;
        }

        public IArgument RawValue { get; }

        public IArgument AdjustedValue { get; }
    }
}
