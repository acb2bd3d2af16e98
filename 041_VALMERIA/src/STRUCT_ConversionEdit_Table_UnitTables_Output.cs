/*
 * Exposes a block of positional arguments as a table of output unit selections: one start argument
 * followed by seventeen unit-code comboboxes at fixed offsets after it. Each combobox wrapper is
 * created on first access. It takes its own argument by index and asks the environment for the
 * information set keyed by that argument's value. The set maps string keys "0", "1" and so on to
 * per-unit dictionaries, and each unit member wraps one of those dictionaries when it is first
 * read. The EMF and Resistance wrappers used here are the same types the input table uses, so
 * changing them affects both tables.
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
    /// Holds only an Offset into the inherited Arguments array, and every property indexes relative
    /// to it. Before AllEnums is read, the array must hold at least Offset + 18 entries, or array
    /// indexing throws IndexOutOfRangeException.
    /// </summary>
    public class STRUCT_ConversionEdit_Table_UnitTables_Output : ContractBase
    {
        #region Fields
        /// <summary>
        /// The backing fields are public, so outside code can preassign a wrapper or set one back
        /// to null; the matching property builds a new wrapper only while its field is null.
        /// </summary>
        public COMBOBOX_UnitCodes_Analytic _COMBOBOX_UnitCodes_Analytic;
        public COMBOBOX_UnitCodes_AngularVelocity _COMBOBOX_UnitCodes_AngularVelocity;
        public COMBOBOX_UnitCodes_Conductance _COMBOBOX_UnitCodes_Conductance;
        public COMBOBOX_UnitCodes_Conductivity _COMBOBOX_UnitCodes_Conductivity;
        public COMBOBOX_UnitCodes_Current _COMBOBOX_UnitCodes_Current;
        public COMBOBOX_UnitCodes_EMF _COMBOBOX_UnitCodes_EMF;
        public COMBOBOX_UnitCodes_Length _COMBOBOX_UnitCodes_Length;
        public COMBOBOX_UnitCodes_Mass _COMBOBOX_UnitCodes_Mass;
        public COMBOBOX_UnitCodes_MassFlow _COMBOBOX_UnitCodes_MassFlow;
        public COMBOBOX_UnitCodes_MassPerVolume _COMBOBOX_UnitCodes_MassPerVolume;
        public COMBOBOX_UnitCodes_Power _COMBOBOX_UnitCodes_Power;
        public COMBOBOX_UnitCodes_Pressure _COMBOBOX_UnitCodes_Pressure;
        public COMBOBOX_UnitCodes_Resistance _COMBOBOX_UnitCodes_Resistance;
        public COMBOBOX_UnitCodes_Temperature _COMBOBOX_UnitCodes_Temperature;
        public COMBOBOX_UnitCodes_Velocity _COMBOBOX_UnitCodes_Velocity;
        public COMBOBOX_UnitCodes_Volume _COMBOBOX_UnitCodes_Volume;
        public COMBOBOX_UnitCodes_VolumeFlow _COMBOBOX_UnitCodes_VolumeFlow;
        #endregion

        #region Construction
        /// <summary>
        /// Stores the offset only; no argument is read and no information set is fetched here, so
        /// construction does no lookups.
        /// </summary>
        public STRUCT_ConversionEdit_Table_UnitTables_Output(IArgument[] arguments, IEnvironment environment, int offset) : base(arguments, environment)
        {
            Offset = offset;
        }
        #endregion

        #region Properties
        public int Offset { get; }

        /// <summary>
        /// The argument at Offset is a start marker, not a combobox; the comboboxes begin one slot
        /// later. For Offset 40 this reads Arguments[40], Analytic reads 41 and VolumeFlow reads
        /// 57.
        /// </summary>
        public IArgument OUTPUT_UNIT_START => Arguments[Offset];
        /// <summary>
        /// Built once on first read through the ?? assignment and then returned from the field on
        /// every later read. The +1 to +17 steps follow declaration order, so inserting a combobox
        /// means renumbering every later offset along with the argument order.
        /// </summary>
        public COMBOBOX_UnitCodes_Analytic COMBOBOX_UnitCodes_Analytic => _COMBOBOX_UnitCodes_Analytic ?? (_COMBOBOX_UnitCodes_Analytic = new COMBOBOX_UnitCodes_Analytic(Arguments, Offset + 1, Environment));
        public COMBOBOX_UnitCodes_AngularVelocity COMBOBOX_UnitCodes_AngularVelocity => _COMBOBOX_UnitCodes_AngularVelocity ?? (_COMBOBOX_UnitCodes_AngularVelocity = new COMBOBOX_UnitCodes_AngularVelocity(Arguments, Offset + 2, Environment));
        public COMBOBOX_UnitCodes_Conductance COMBOBOX_UnitCodes_Conductance => _COMBOBOX_UnitCodes_Conductance ?? (_COMBOBOX_UnitCodes_Conductance = new COMBOBOX_UnitCodes_Conductance(Arguments, Offset + 3, Environment));
        public COMBOBOX_UnitCodes_Conductivity COMBOBOX_UnitCodes_Conductivity => _COMBOBOX_UnitCodes_Conductivity ?? (_COMBOBOX_UnitCodes_Conductivity = new COMBOBOX_UnitCodes_Conductivity(Arguments, Offset + 4, Environment));
        public COMBOBOX_UnitCodes_Current COMBOBOX_UnitCodes_Current => _COMBOBOX_UnitCodes_Current ?? (_COMBOBOX_UnitCodes_Current = new COMBOBOX_UnitCodes_Current(Arguments, Offset + 5, Environment));
        public COMBOBOX_UnitCodes_EMF COMBOBOX_UnitCodes_EMF => _COMBOBOX_UnitCodes_EMF ?? (_COMBOBOX_UnitCodes_EMF = new COMBOBOX_UnitCodes_EMF(Arguments, Offset + 6, Environment));
        public COMBOBOX_UnitCodes_Length COMBOBOX_UnitCodes_Length => _COMBOBOX_UnitCodes_Length ?? (_COMBOBOX_UnitCodes_Length = new COMBOBOX_UnitCodes_Length(Arguments, Offset + 7, Environment));
        public COMBOBOX_UnitCodes_Mass COMBOBOX_UnitCodes_Mass => _COMBOBOX_UnitCodes_Mass ?? (_COMBOBOX_UnitCodes_Mass = new COMBOBOX_UnitCodes_Mass(Arguments, Offset + 8, Environment));
        public COMBOBOX_UnitCodes_MassFlow COMBOBOX_UnitCodes_MassFlow => _COMBOBOX_UnitCodes_MassFlow ?? (_COMBOBOX_UnitCodes_MassFlow = new COMBOBOX_UnitCodes_MassFlow(Arguments, Offset + 9, Environment));
        public COMBOBOX_UnitCodes_MassPerVolume COMBOBOX_UnitCodes_MassPerVolume => _COMBOBOX_UnitCodes_MassPerVolume ?? (_COMBOBOX_UnitCodes_MassPerVolume = new COMBOBOX_UnitCodes_MassPerVolume(Arguments, Offset + 10, Environment));
        public COMBOBOX_UnitCodes_Power COMBOBOX_UnitCodes_Power => _COMBOBOX_UnitCodes_Power ?? (_COMBOBOX_UnitCodes_Power = new COMBOBOX_UnitCodes_Power(Arguments, Offset + 11, Environment));
        public COMBOBOX_UnitCodes_Pressure COMBOBOX_UnitCodes_Pressure => _COMBOBOX_UnitCodes_Pressure ?? (_COMBOBOX_UnitCodes_Pressure = new COMBOBOX_UnitCodes_Pressure(Arguments, Offset + 12, Environment));
        public COMBOBOX_UnitCodes_Resistance COMBOBOX_UnitCodes_Resistance => _COMBOBOX_UnitCodes_Resistance ?? (_COMBOBOX_UnitCodes_Resistance = new COMBOBOX_UnitCodes_Resistance(Arguments, Offset + 13, Environment));
        public COMBOBOX_UnitCodes_Temperature COMBOBOX_UnitCodes_Temperature => _COMBOBOX_UnitCodes_Temperature ?? (_COMBOBOX_UnitCodes_Temperature = new COMBOBOX_UnitCodes_Temperature(Arguments, Offset + 14, Environment));
        public COMBOBOX_UnitCodes_Velocity COMBOBOX_UnitCodes_Velocity => _COMBOBOX_UnitCodes_Velocity ?? (_COMBOBOX_UnitCodes_Velocity = new COMBOBOX_UnitCodes_Velocity(Arguments, Offset + 15, Environment));
        public COMBOBOX_UnitCodes_Volume COMBOBOX_UnitCodes_Volume => _COMBOBOX_UnitCodes_Volume ?? (_COMBOBOX_UnitCodes_Volume = new COMBOBOX_UnitCodes_Volume(Arguments, Offset + 16, Environment));
        /// <summary>
        /// Last slot of the table, at Offset + 17.
        /// </summary>
        public COMBOBOX_UnitCodes_VolumeFlow COMBOBOX_UnitCodes_VolumeFlow => _COMBOBOX_UnitCodes_VolumeFlow ?? (_COMBOBOX_UnitCodes_VolumeFlow = new COMBOBOX_UnitCodes_VolumeFlow(Arguments, Offset + 17, Environment));
        /// <summary>
        /// Returns the seventeen wrappers in offset order as ContractBase, so callers can walk
        /// every combobox without knowing the concrete types.
        /// </summary>
        public IEnumerable<ContractBase> AllEnums
        {
            get
            {
                // Each read builds a fresh array, but its elements are the cached wrappers, so
                // repeated reads return new arrays holding the same instances. Reading it also
                // forces creation of every wrapper not yet built, with one information-set lookup
                // each.
                return new ContractBase[]
                {
                    COMBOBOX_UnitCodes_Analytic,
                    COMBOBOX_UnitCodes_AngularVelocity,
                    COMBOBOX_UnitCodes_Conductance,
                    COMBOBOX_UnitCodes_Conductivity,
                    COMBOBOX_UnitCodes_Current,
                    COMBOBOX_UnitCodes_EMF,
                    COMBOBOX_UnitCodes_Length,
                    COMBOBOX_UnitCodes_Mass,
                    COMBOBOX_UnitCodes_MassFlow,
                    COMBOBOX_UnitCodes_MassPerVolume,
                    COMBOBOX_UnitCodes_Power,
                    COMBOBOX_UnitCodes_Pressure,
                    COMBOBOX_UnitCodes_Resistance,
                    COMBOBOX_UnitCodes_Temperature,
                    COMBOBOX_UnitCodes_Velocity,
                    COMBOBOX_UnitCodes_Volume,
                    COMBOBOX_UnitCodes_VolumeFlow
                };
            }
        }
        #endregion
    }
    /// <summary>
    /// Wraps one combobox argument whose information set holds two entries, under keys "0" and "1".
    /// Implementing IMeasurementUnitClass lets callers treat it like any other unit class through
    /// Name and Units.
    /// </summary>
    public class COMBOBOX_UnitCodes_Analytic : ContractBase, IMeasurementUnitClass
    {
        #region Fields
        public MeasurementUnit_Member _Percent_0;
        public MeasurementUnit_Member _PH_0;
        /// <summary>
        /// Fetched once in the constructor and kept for the wrapper's lifetime, while Name keeps
        /// reading the argument's current value.
        /// </summary>
        IDictionary<string, IDictionary<string, string>> values;
        #endregion

        #region Constructor

        /// <summary>
        /// The index is absolute within arguments, already offset by the calling table. An index
        /// past the end throws IndexOutOfRangeException before any lookup happens.
        /// </summary>
        public COMBOBOX_UnitCodes_Analytic(IArgument[] arguments, int index, IEnvironment environment) : base(arguments, environment)
        {
            Argument = arguments[index];
            // Argument must be assigned first because its Value is the lookup key.
            values = environment.GetInformationSet(Argument.Value);
        }
        #endregion

        #region Properties
        public string Name => Argument.Value;
        public IArgument Argument { get; }
        /// <summary>
        /// Created on first read from the entry under the positional string key "0", not from the
        /// unit's ID field. A missing key is only looked up at this point, not at construction.
        /// </summary>
        public MeasurementUnit_Member Percent_0 => _Percent_0 ?? (_Percent_0 = new MeasurementUnit_Member(values["0"]));
        /// <summary>
        /// Reads key "1"; the entry is chosen by this key, not by the suffix of the member's name.
        /// </summary>
        public MeasurementUnit_Member PH_0 => _PH_0 ?? (_PH_0 = new MeasurementUnit_Member(values["1"]));

        /// <summary>
        /// Returns All unchanged; because IEnumerable&lt;T&gt; is covariant, the
        /// MeasurementUnit_Member sequence serves as a sequence of IMeasurementUnit without
        /// copying.
        /// </summary>
        public IEnumerable<IMeasurementUnit> Units => All;

        /// <summary>
        /// An iterator, so nothing runs until enumeration. Each enumeration goes through the lazy
        /// properties again, which hand back the same cached members, so two enumerations yield
        /// identical instances in the same order.
        /// </summary>
        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return Percent_0;
                yield return PH_0;
            }
        }
        #endregion
    }

    /// <summary>
    /// Same pattern as the Analytic wrapper, with a single unit under key "0".
    /// </summary>
    public class COMBOBOX_UnitCodes_AngularVelocity : ContractBase, IMeasurementUnitClass
    {
        #region Fields
        public MeasurementUnit_Member _Rpm_0;
        IDictionary<string, IDictionary<string, string>> values;
        #endregion

        #region Constructor

        public COMBOBOX_UnitCodes_AngularVelocity(IArgument[] arguments, int index, IEnvironment environment) : base(arguments, environment)
        {
            Argument = arguments[index];
            values = environment.GetInformationSet(Argument.Value);
        }
        #endregion

        #region Properties
        public string Name => Argument.Value;
        public IArgument Argument { get; }
        public MeasurementUnit_Member Rpm_0 => _Rpm_0 ?? (_Rpm_0 = new MeasurementUnit_Member(values["0"]));

        public IEnumerable<IMeasurementUnit> Units => All;

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return Rpm_0;
            }
        }
        #endregion
    }

    /// <summary>
    /// Three units under keys "0" to "2"; All yields them in key order.
    /// </summary>
    public class COMBOBOX_UnitCodes_Conductance : ContractBase, IMeasurementUnitClass
    {
        #region Fields
        public MeasurementUnit_Member _ΜS_0;
        public MeasurementUnit_Member _S_1;
        public MeasurementUnit_Member _MS_2;
        IDictionary<string, IDictionary<string, string>> values;
        #endregion

        #region Constructor

        public COMBOBOX_UnitCodes_Conductance(IArgument[] arguments, int index, IEnvironment environment) : base(arguments, environment)
        {
            Argument = arguments[index];
            values = environment.GetInformationSet(Argument.Value);
        }
        #endregion

        #region Properties
        public string Name => Argument.Value;
        public IArgument Argument { get; }
        public MeasurementUnit_Member ΜS_0 => _ΜS_0 ?? (_ΜS_0 = new MeasurementUnit_Member(values["0"]));
        public MeasurementUnit_Member S_1 => _S_1 ?? (_S_1 = new MeasurementUnit_Member(values["1"]));
        public MeasurementUnit_Member MS_2 => _MS_2 ?? (_MS_2 = new MeasurementUnit_Member(values["2"]));

        public IEnumerable<IMeasurementUnit> Units => All;

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return ΜS_0;
                yield return S_1;
                yield return MS_2;
            }
        }
        #endregion
    }

    /// <summary>
    /// Four units under keys "0" to "3", enumerated by All in that order.
    /// </summary>
    public class COMBOBOX_UnitCodes_Conductivity : ContractBase, IMeasurementUnitClass
    {
        #region Fields
        public MeasurementUnit_Member _MS_Per_cm_0;
        public MeasurementUnit_Member _ΜS_Per_cm_1;
        public MeasurementUnit_Member _S_Per_cm_2;
        public MeasurementUnit_Member _MS_Per_m_3;
        IDictionary<string, IDictionary<string, string>> values;
        #endregion

        #region Constructor

        public COMBOBOX_UnitCodes_Conductivity(IArgument[] arguments, int index, IEnvironment environment) : base(arguments, environment)
        {
            Argument = arguments[index];
            values = environment.GetInformationSet(Argument.Value);
        }
        #endregion

        #region Properties
        public string Name => Argument.Value;
        public IArgument Argument { get; }
        /// <summary>
        /// Each of the four properties reads a different key. A set with fewer entries is only
        /// found lacking when the missing member is first read.
        /// </summary>
        public MeasurementUnit_Member MS_Per_cm_0 => _MS_Per_cm_0 ?? (_MS_Per_cm_0 = new MeasurementUnit_Member(values["0"]));
        public MeasurementUnit_Member ΜS_Per_cm_1 => _ΜS_Per_cm_1 ?? (_ΜS_Per_cm_1 = new MeasurementUnit_Member(values["1"]));
        public MeasurementUnit_Member S_Per_cm_2 => _S_Per_cm_2 ?? (_S_Per_cm_2 = new MeasurementUnit_Member(values["2"]));
        public MeasurementUnit_Member MS_Per_m_3 => _MS_Per_m_3 ?? (_MS_Per_m_3 = new MeasurementUnit_Member(values["3"]));

        public IEnumerable<IMeasurementUnit> Units => All;

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return MS_Per_cm_0;
                yield return ΜS_Per_cm_1;
                yield return S_Per_cm_2;
                yield return MS_Per_m_3;
            }
        }
        #endregion
    }
    /// <summary>
    /// Two units under keys "0" and "1".
    /// </summary>
    public class COMBOBOX_UnitCodes_Current : ContractBase, IMeasurementUnitClass
    {
        #region Fields
        public MeasurementUnit_Member _MA_0;
        public MeasurementUnit_Member _A_1;
        IDictionary<string, IDictionary<string, string>> values;
        #endregion

        #region Constructor

        public COMBOBOX_UnitCodes_Current(IArgument[] arguments, int index, IEnvironment environment) : base(arguments, environment)
        {
            Argument = arguments[index];
            values = environment.GetInformationSet(Argument.Value);
        }
        #endregion

        #region Properties
        public string Name => Argument.Value;
        public IArgument Argument { get; }
        public MeasurementUnit_Member MA_0 => _MA_0 ?? (_MA_0 = new MeasurementUnit_Member(values["0"]));
        public MeasurementUnit_Member A_1 => _A_1 ?? (_A_1 = new MeasurementUnit_Member(values["1"]));

        public IEnumerable<IMeasurementUnit> Units => All;

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return MA_0;
                yield return A_1;
            }
        }
        #endregion
    }
}
