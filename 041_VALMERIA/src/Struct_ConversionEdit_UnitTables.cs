/*
 * Describes the input side of the conversion table with the same layout as the output side: a
 * start argument at Offset, then three unit-code comboboxes. The file also holds the EMF and
 * Resistance wrappers both tables share, a Percent wrapper, and MeasurementUnit_Member, the
 * per-unit record each wrapper builds from one dictionary of its information set. Each member
 * reads and converts its string fields only on first access, then caches them. ConvertValue turns
 * a value in one unit into another using both units' Factor and Offset.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Components.Contract;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.ContractGeneration;
using HMI.Core.Infrastructure.Interfaces;

namespace VALMERIA
{
    /// <summary>
    /// Needs at least Offset + 4 arguments once AllEnums or the Percent combobox is read. For
    /// Offset 10, the marker is Arguments[10] and the comboboxes read 11, 12 and 13.
    /// </summary>
    public class STRUCT_ConversionEdit_Table_UnitTables_Input : ContractBase
    {
        #region Fields
        public COMBOBOX_UnitCodes_EMF _COMBOBOX_UnitCodes_EMF;
        public COMBOBOX_UnitCodes_Resistance _COMBOBOX_UnitCodes_Resistance;
        public COMBOBOX_UnitCodes_Percent _COMBOBOX_UnitCodes_Percent;
        #endregion

        #region Construction
        /// <summary>
        /// As on the output side, only the offset is stored; wrappers and their information sets
        /// are created on first property access.
        /// </summary>
        public STRUCT_ConversionEdit_Table_UnitTables_Input(IArgument[] arguments, IEnvironment environment, int offset) : base(arguments, environment)
        {
            Offset = offset;
        }
        #endregion

        #region Properties
        public int Offset { get; }

        public IArgument INPUT_UNIT_START => Arguments[Offset];
        /// <summary>
        /// The same type as the output table's EMF combobox, but built at this table's own offset.
        /// The two tables therefore hold separate instances, each with its own information-set
        /// lookup.
        /// </summary>
        public COMBOBOX_UnitCodes_EMF COMBOBOX_UnitCodes_EMF => _COMBOBOX_UnitCodes_EMF ?? (_COMBOBOX_UnitCodes_EMF = new COMBOBOX_UnitCodes_EMF(Arguments, Offset + 1, Environment));
        public COMBOBOX_UnitCodes_Resistance COMBOBOX_UnitCodes_Resistance => _COMBOBOX_UnitCodes_Resistance ?? (_COMBOBOX_UnitCodes_Resistance = new COMBOBOX_UnitCodes_Resistance(Arguments, Offset + 2, Environment));
        public COMBOBOX_UnitCodes_Percent COMBOBOX_UnitCodes_Percent => _COMBOBOX_UnitCodes_Percent ?? (_COMBOBOX_UnitCodes_Percent = new COMBOBOX_UnitCodes_Percent(Arguments, Offset + 3, Environment));
        /// <summary>
        /// Builds a new three-element array on each read, in offset order, creating any wrapper not
        /// yet built.
        /// </summary>
        public IEnumerable<ContractBase> AllEnums
        {
            get
            {
                return new ContractBase[]
                {
                    COMBOBOX_UnitCodes_EMF,
                    COMBOBOX_UnitCodes_Resistance,
                    COMBOBOX_UnitCodes_Percent
                };
            }
        }
        #endregion
    }

    /// <summary>
    /// Two units under keys "0" and "1".
    /// </summary>
    public class COMBOBOX_UnitCodes_EMF : ContractBase, IMeasurementUnitClass
    {
        #region Fields
        public MeasurementUnit_Member _MV_0;
        public MeasurementUnit_Member _V_1;
        IDictionary<string, IDictionary<string, string>> values;
        #endregion

        #region Constructor

        public COMBOBOX_UnitCodes_EMF(IArgument[] arguments, int index, IEnvironment environment) : base(arguments, environment)
        {
            Argument = arguments[index];
            // Fetched once at construction. Name later goes back to the argument, but the units
            // stay tied to this set.
            values = environment.GetInformationSet(Argument.Value);
        }
        #endregion

        #region Properties
        public string Name => Argument.Value;
        public IArgument Argument { get; }
        public MeasurementUnit_Member MV_0 => _MV_0 ?? (_MV_0 = new MeasurementUnit_Member(values["0"]));
        public MeasurementUnit_Member V_1 => _V_1 ?? (_V_1 = new MeasurementUnit_Member(values["1"]));

        public IEnumerable<IMeasurementUnit> Units => All;

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return MV_0;
                yield return V_1;
            }
        }
        #endregion
    }
    /// <summary>
    /// Wraps one unit's string dictionary and exposes its entries as typed properties. Each
    /// property pairs a value field with an _isParsed flag, so its key is looked up and converted
    /// at most once. Factor and Offset drive ConvertValue; Name and Factor drive Equals.
    /// </summary>
    public class MeasurementUnit_Member : IMeasurementUnit
    {
        #region Fields
        /// <summary>
        /// The reference is stored as given, so later changes to the dictionary affect only
        /// properties not yet read.
        /// </summary>
        IDictionary<string, string> data;
        int _ID;
        /// <summary>
        /// A separate flag is needed because each type's default (0, false, null) can also be a
        /// real parsed value, so the value alone cannot show whether parsing happened.
        /// </summary>
        bool _ID_isParsed;
        string _Value;
        bool _Value_isParsed;
        string _Name;
        bool _Name_isParsed;
        string _FromBase;
        bool _FromBase_isParsed;
        string _ToBase;
        bool _ToBase_isParsed;
        string _PhysicalUnit;
        bool _PhysicalUnit_isParsed;
        string _Description;
        bool _Description_isParsed;
        string _VISIBLE;
        bool _VISIBLE_isParsed;
        string _WRITE;
        bool _WRITE_isParsed;
        string _UnitClass;
        bool _UnitClass_isParsed;
        string _SymbolName;
        bool _SymbolName_isParsed;
        double _Offset;
        bool _Offset_isParsed;
        double _Factor;
        bool _Factor_isParsed;
        bool _NegativeValuesAllowed;
        bool _NegativeValuesAllowed_isParsed;
        #endregion

        #region Constructor

        public MeasurementUnit_Member(IDictionary<string, string> data)
        {
            this.data = data;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Converted from the "ID" entry, which is separate from the positional key the wrapper
        /// used to select this dictionary.
        /// </summary>
        public int ID
        {
            get
            {
                if (!_ID_isParsed)
                {
                    // The flag is set before the conversion, so if the lookup or conversion
                    // throws, later reads return the default (0 here) instead of trying again;
                    // every property below uses the same order.
                    _ID_isParsed = true;
                    _ID = EnumFieldConverter<int>.Convert(data["ID"]);
                }
                return _ID;
            }
        }

        public string Value
        {
            get
            {
                if (!_Value_isParsed)
                {
                    _Value_isParsed = true;
                    _Value = EnumFieldConverter<string>.Convert(data["Value"]);
                }
                return _Value;
            }
        }

        public string Name
        {
            get
            {
                if (!_Name_isParsed)
                {
                    _Name_isParsed = true;
                    _Name = EnumFieldConverter<string>.Convert(data["Name"]);
                }
                return _Name;
            }
        }

        public string FromBase
        {
            get
            {
                if (!_FromBase_isParsed)
                {
                    _FromBase_isParsed = true;
                    _FromBase = EnumFieldConverter<string>.Convert(data["FromBase"]);
                }
                return _FromBase;
            }
        }

        public string ToBase
        {
            get
            {
                if (!_ToBase_isParsed)
                {
                    _ToBase_isParsed = true;
                    _ToBase = EnumFieldConverter<string>.Convert(data["ToBase"]);
                }
                return _ToBase;
            }
        }

        public string PhysicalUnit
        {
            get
            {
                if (!_PhysicalUnit_isParsed)
                {
                    _PhysicalUnit_isParsed = true;
                    _PhysicalUnit = EnumFieldConverter<string>.Convert(data["PhysicalUnit"]);
                }
                return _PhysicalUnit;
            }
        }

        public string Description
        {
            get
            {
                if (!_Description_isParsed)
                {
                    _Description_isParsed = true;
                    _Description = EnumFieldConverter<string>.Convert(data["Description"]);
                }
                return _Description;
            }
        }

        public string VISIBLE
        {
            get
            {
                if (!_VISIBLE_isParsed)
                {
                    _VISIBLE_isParsed = true;
                    _VISIBLE = EnumFieldConverter<string>.Convert(data["VISIBLE"]);
                }
                return _VISIBLE;
            }
        }

        public string WRITE
        {
            get
            {
                if (!_WRITE_isParsed)
                {
                    _WRITE_isParsed = true;
                    _WRITE = EnumFieldConverter<string>.Convert(data["WRITE"]);
                }
                return _WRITE;
            }
        }

        public string UnitClass
        {
            get
            {
                if (!_UnitClass_isParsed)
                {
                    _UnitClass_isParsed = true;
                    _UnitClass = EnumFieldConverter<string>.Convert(data["UnitClass"]);
                }
                return _UnitClass;
            }
        }

        public string SymbolName
        {
            get
            {
                if (!_SymbolName_isParsed)
                {
                    _SymbolName_isParsed = true;
                    _SymbolName = EnumFieldConverter<string>.Convert(data["SymbolName"]);
                }
                return _SymbolName;
            }
        }

        /// <summary>
        /// This Offset belongs to the unit, not to the argument tables; together with Factor it
        /// forms this unit's side of the conversion.
        /// </summary>
        public double Offset
        {
            get
            {
                if (!_Offset_isParsed)
                {
                    _Offset_isParsed = true;
                    _Offset = EnumFieldConverter<double>.Convert(data["Offset"]);
                }
                return _Offset;
            }
        }

        public double Factor
        {
            get
            {
                if (!_Factor_isParsed)
                {
                    _Factor_isParsed = true;
                    _Factor = EnumFieldConverter<double>.Convert(data["Factor"]);
                }
                return _Factor;
            }
        }

        /// <summary>
        /// Parsed as bool from its entry; nothing in this class enforces it, ConvertValue included.
        /// </summary>
        public bool NegativeValuesAllowed
        {
            get
            {
                if (!_NegativeValuesAllowed_isParsed)
                {
                    _NegativeValuesAllowed_isParsed = true;
                    _NegativeValuesAllowed = EnumFieldConverter<bool>.Convert(data["NegativeValuesAllowed"]);
                }
                return _NegativeValuesAllowed;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Converts a decimal from this unit into destinationUnit, passing this unit's Factor and
        /// Offset as the source pair and the destination's pair after them. A null destinationUnit
        /// throws NullReferenceException when its Factor is read.
        /// </summary>
        public decimal ConvertValue(decimal value, IMeasurementUnit destinationUnit)
        {
            // The value goes through double for the conversion, so decimal digits beyond double
            // precision are not kept.
            var converted = UnitHandling.UnitConversion.ConvertActualValueInCustomUnit((double)value, Factor, Offset, destinationUnit.Factor, destinationUnit.Offset);
            // The explicit cast back to decimal throws OverflowException if the result is NaN,
            // infinite or outside decimal's range.
            return (decimal)converted;
        }

        /// <summary>
        /// Compares only Factor and Name, so two units with equal Name and Factor but different
        /// Offset count as equal.
        /// </summary>
        public bool Equals(IMeasurementUnit unit)
        {
            //Is null?
            if (unit == null || unit.Name == null)
            {
                //No source? Absolutely not equal
                return false;
            }
            //Otherwise check factor and name // Priority Name, because the factor sometimes might not change, when only unit name changes
            return unit.Factor == Factor && unit.Name.Equals(Name);
        }
        #endregion
    }


    /// <summary>
    /// Two units under keys "0" and "1"; this type backs the Resistance combobox of both the input
    /// and output tables.
    /// </summary>
    public class COMBOBOX_UnitCodes_Resistance : ContractBase, IMeasurementUnitClass
    {
        #region Fields
        public MeasurementUnit_Member _Ohm_0;
        public MeasurementUnit_Member _KOhm_1;
        IDictionary<string, IDictionary<string, string>> values;
        #endregion

        #region Constructor

        public COMBOBOX_UnitCodes_Resistance(IArgument[] arguments, int index, IEnvironment environment) : base(arguments, environment)
        {
            Argument = arguments[index];
            values = environment.GetInformationSet(Argument.Value);
        }
        #endregion

        #region Properties
        public string Name => Argument.Value;
        public IArgument Argument { get; }
        public MeasurementUnit_Member Ohm_0 => _Ohm_0 ?? (_Ohm_0 = new MeasurementUnit_Member(values["0"]));
        public MeasurementUnit_Member KOhm_1 => _KOhm_1 ?? (_KOhm_1 = new MeasurementUnit_Member(values["1"]));

        public IEnumerable<IMeasurementUnit> Units => All;

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return Ohm_0;
                yield return KOhm_1;
            }
        }
        #endregion
    }

    /// <summary>
    /// Holds a single unit under key "0".
    /// </summary>
    public class COMBOBOX_UnitCodes_Percent : ContractBase, IMeasurementUnitClass
    {
        #region Fields
        public MeasurementUnit_Member _COMBOBOX_UnitCodes_Analytic_percent_0;
        IDictionary<string, IDictionary<string, string>> values;
        #endregion

        #region Constructor

        public COMBOBOX_UnitCodes_Percent(IArgument[] arguments, int index, IEnvironment environment) : base(arguments, environment)
        {
            Argument = arguments[index];
            values = environment.GetInformationSet(Argument.Value);
        }
        #endregion

        #region Properties
        public string Name => Argument.Value;
        public IArgument Argument { get; }
        /// <summary>
        /// Built lazily from key "0" of the set fetched for this wrapper's own argument.
        /// </summary>
        public MeasurementUnit_Member COMBOBOX_UnitCodes_Analytic_percent_0 => _COMBOBOX_UnitCodes_Analytic_percent_0 ?? (_COMBOBOX_UnitCodes_Analytic_percent_0 = new MeasurementUnit_Member(values["0"]));

        /// <summary>
        /// Exposes the one member through the same covariant path the other wrappers use.
        /// </summary>
        public IEnumerable<IMeasurementUnit> Units => All;

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return COMBOBOX_UnitCodes_Analytic_percent_0;
            }
        }
        #endregion
    }
}
