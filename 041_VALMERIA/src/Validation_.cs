/*
 * Checks that a populated conversion-table plugin argument structure has exactly the shape this
 * validator expects, and throws ValidationException at the first mismatch. The entry point walks
 * six sections in a fixed order. Each section validator first compares a string marker, then
 * either delegates to per-combobox validators that compare enum value names, or compares argument
 * Id strings. No state is kept between calls, and every check is an exact ordinal string
 * comparison. A normal return means every checked member matched.
 */
using System;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.ContractGeneration;
using UnitHandling;
namespace VALMERIA
{
    /// <summary>
    /// Declares no fields, so an instance carries nothing from one call to the next. Calls affect
    /// each other only through the order the entry point imposes, and a thrown exception leaves
    /// nothing half-updated because nothing is written.
    /// </summary>
    public class Validation_
    {
        /// <summary>
        /// Entry point for a whole plugin argument set. It returns normally only when all six
        /// sections pass. Otherwise the ValidationException from the first failing nested check
        /// propagates unchanged and no later section is examined. The args array is handed
        /// unchanged to every section validator, and each section validator forwards it to any
        /// combobox validators it calls.
        /// </summary>
        public void Validate_STRUCT_ConversionEdit_Table_PluginArguments(STRUCT_ConversionEdit_Table_PluginArguments value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // Input unit tables are checked first, so a wrong input combobox name is reported even
            // when output tables or entry Ids are also wrong. Reordering these six calls changes
            // which error a caller sees, not whether validation fails.
            Validate_STRUCT_ConversionEdit_Table_UnitTables_Input(value.STRUCT_ConversionEdit_Table_UnitTables_Input, args);
            // Output unit tables come next. They reuse the EMF and Resistance validators also
            // called for the input side, so a change to either of those methods affects both sides
            // at once.
            Validate_STRUCT_ConversionEdit_Table_UnitTables_Output(value.STRUCT_ConversionEdit_Table_UnitTables_Output, args);
            // The table entries section holds the largest block of checks, fifty raw/adjusted
            // argument pairs. It runs only after both unit-table sections have passed.
            Validate_STRUCT_ConversionEdit_Table_Entries(value.STRUCT_ConversionEdit_Table_Entries, args);
            // Information-and-write parameters come after the entries. Their expected Ids are
            // three-digit strings, unlike the five-digit entry Ids checked just before.
            Validate_STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter(value.STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter, args);
            // The special section holds a single argument check besides its marker. It still runs
            // only after the larger sections have succeeded.
            Validate_STRUCT_ConversionEdit_Communication_Special_Parameter(value.STRUCT_ConversionEdit_Communication_Special_Parameter, args);
            // Device identification is checked last, so a failure here means every other section
            // already matched.
            Validate_STRUCT_ConversionEdit_Device_Identification(value.STRUCT_ConversionEdit_Device_Identification, args);
        }

        /// <summary>
        /// Validates the input-side unit tables: a marker string first, then three comboboxes. The
        /// marker check guards the rest, so a structure whose marker is wrong fails before any
        /// combobox name is read.
        /// </summary>
        public void Validate_STRUCT_ConversionEdit_Table_UnitTables_Input(STRUCT_ConversionEdit_Table_UnitTables_Input value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The marker comparison is exact and ordinal, so a case difference or surrounding
            // whitespace in Value fails the check. If the INPUT_UNIT_START member is a null
            // reference, reading Value throws NullReferenceException rather than
            // ValidationException.
            if (value.INPUT_UNIT_START.Value != "INPUT_UNIT_START")
            {
                // The message formats the member itself rather than its Value, so the text between
                // the quotes is whatever that member's ToString returns.
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Value 'INPUT_UNIT_START' expected for property INPUT_UNIT_START, found value '{0}'", value.INPUT_UNIT_START));
            }

            // EMF is validated before resistance and percent. Each call throws on its first
            // mismatched name, so at most one combobox error is reported per run.
            Validate_COMBOBOX_UnitCodes_EMF(value.COMBOBOX_UnitCodes_EMF, args);
            Validate_COMBOBOX_UnitCodes_Resistance(value.COMBOBOX_UnitCodes_Resistance, args);
            // The percent combobox on the input side has its own validator. The name it expects is
            // the same string the output-side analytic validator expects for its Percent_0 member.
            Validate_COMBOBOX_UnitCodes_Percent(value.COMBOBOX_UnitCodes_Percent, args);
        }

        /// <summary>
        /// Requires the two EMF options to carry their exact generated enum names. The comparison
        /// is ordinal and includes the prefix, so a name that differs only in case is rejected; for
        /// example, $COMBOBOX_UnitCodes_EMF_MV_0 fails where mV is expected. Both the input and
        /// output unit-table validators call this method.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_EMF(COMBOBOX_UnitCodes_EMF value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // Each expected name follows one pattern: a dollar sign, the combobox type name, an
            // underscore, then the option label and its index. Here the label mV and index 0 give
            // $COMBOBOX_UnitCodes_EMF_mV_0.
            if (value.MV_0.Name != "$COMBOBOX_UnitCodes_EMF_mV_0")
            {
                // The message reports the name that was found, so the caller sees the offending
                // value. The expected label appears without the dollar prefix or type name.
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'mV_0' was expected for property MV_0, found enum value '{0}'", value.MV_0.Name));
            }

            // The second option carries index 1. Checks run in index order, so a structure with
            // both names wrong reports only the mV_0 mismatch.
            if (value.V_1.Name != "$COMBOBOX_UnitCodes_EMF_V_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'V_1' was expected for property V_1, found enum value '{0}'", value.V_1.Name));
            }
        }

        /// <summary>
        /// Uses the same pattern as the EMF validator for the two resistance options. Like EMF, it
        /// is shared by the input and output unit-table validators, so changing an expected name
        /// here changes the rule for both sides.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Resistance(COMBOBOX_UnitCodes_Resistance value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // Ohm keeps its upper-case O in the expected name, matching the property name exactly
            // in this one case.
            if (value.Ohm_0.Name != "$COMBOBOX_UnitCodes_Resistance_Ohm_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'Ohm_0' was expected for property Ohm_0, found enum value '{0}'", value.Ohm_0.Name));
            }

            // The property is KOhm_1 but the expected name uses lower-case kOhm. The comparison is
            // case-sensitive, so $COMBOBOX_UnitCodes_Resistance_KOhm_1 would be rejected.
            if (value.KOhm_1.Name != "$COMBOBOX_UnitCodes_Resistance_kOhm_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'kOhm_1' was expected for property KOhm_1, found enum value '{0}'", value.KOhm_1.Name));
            }
        }

        /// <summary>
        /// Checks the single option of the input-side percent combobox. Its expected name is built
        /// from the analytic combobox prefix, not from the percent type's own name, so it does not
        /// follow the type-name pattern the other combobox validators use.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Percent(COMBOBOX_UnitCodes_Percent value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            if (value.COMBOBOX_UnitCodes_Analytic_percent_0.Name != "$COMBOBOX_UnitCodes_Analytic_percent_0")
            {
                // This message quotes the full dollar-prefixed name as the expected value, where
                // the sibling messages quote only the option label.
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named '$COMBOBOX_UnitCodes_Analytic_percent_0' was expected for property COMBOBOX_UnitCodes_Analytic_percent_0, found enum value '{0}'", value.COMBOBOX_UnitCodes_Analytic_percent_0.Name));
            }
        }

        /// <summary>
        /// Validates the output-side unit tables: the marker, then seventeen combobox validators in
        /// alphabetical order by unit kind. The first mismatch stops the walk, so the comboboxes
        /// later in the list are not examined.
        /// </summary>
        public void Validate_STRUCT_ConversionEdit_Table_UnitTables_Output(STRUCT_ConversionEdit_Table_UnitTables_Output value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // Applies the same exact-match marker rule as the input side, with its own marker
            // text, so a structure carrying the input marker text here fails immediately.
            if (value.OUTPUT_UNIT_START.Value != "OUTPUT_UNIT_START")
            {
                // As on the input side, the member itself is formatted into the message rather
                // than its Value.
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Value 'OUTPUT_UNIT_START' expected for property OUTPUT_UNIT_START, found value '{0}'", value.OUTPUT_UNIT_START));
            }

            // Analytic comes first in the alphabetical sequence. Its Percent_0 check expects the
            // same name string the input-side percent validator expects.
            Validate_COMBOBOX_UnitCodes_Analytic(value.COMBOBOX_UnitCodes_Analytic, args);
            Validate_COMBOBOX_UnitCodes_AngularVelocity(value.COMBOBOX_UnitCodes_AngularVelocity, args);
            Validate_COMBOBOX_UnitCodes_Conductance(value.COMBOBOX_UnitCodes_Conductance, args);
            Validate_COMBOBOX_UnitCodes_Conductivity(value.COMBOBOX_UnitCodes_Conductivity, args);
            Validate_COMBOBOX_UnitCodes_Current(value.COMBOBOX_UnitCodes_Current, args);
            // EMF is validated a second time here, with the output structure's own EMF member; one
            // method serves both sides.
            Validate_COMBOBOX_UnitCodes_EMF(value.COMBOBOX_UnitCodes_EMF, args);
            Validate_COMBOBOX_UnitCodes_Length(value.COMBOBOX_UnitCodes_Length, args);
            Validate_COMBOBOX_UnitCodes_Mass(value.COMBOBOX_UnitCodes_Mass, args);
            Validate_COMBOBOX_UnitCodes_MassFlow(value.COMBOBOX_UnitCodes_MassFlow, args);
            Validate_COMBOBOX_UnitCodes_MassPerVolume(value.COMBOBOX_UnitCodes_MassPerVolume, args);
            Validate_COMBOBOX_UnitCodes_Power(value.COMBOBOX_UnitCodes_Power, args);
            Validate_COMBOBOX_UnitCodes_Pressure(value.COMBOBOX_UnitCodes_Pressure, args);
            // Resistance, like EMF, reuses the validator shared with the input side.
            Validate_COMBOBOX_UnitCodes_Resistance(value.COMBOBOX_UnitCodes_Resistance, args);
            Validate_COMBOBOX_UnitCodes_Temperature(value.COMBOBOX_UnitCodes_Temperature, args);
            Validate_COMBOBOX_UnitCodes_Velocity(value.COMBOBOX_UnitCodes_Velocity, args);
            Validate_COMBOBOX_UnitCodes_Volume(value.COMBOBOX_UnitCodes_Volume, args);
            Validate_COMBOBOX_UnitCodes_VolumeFlow(value.COMBOBOX_UnitCodes_VolumeFlow, args);
        }

        /// <summary>
        /// Checks the two analytic options. Both expected names end in index 0, so the indices here
        /// do not count upward as they do in the other combobox validators. Each name is still
        /// compared separately and must match exactly.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Analytic(COMBOBOX_UnitCodes_Analytic value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The Percent_0 name keeps a lower-case percent label even though the property name is
            // capitalised.
            if (value.Percent_0.Name != "$COMBOBOX_UnitCodes_Analytic_percent_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'percent_0' was expected for property Percent_0, found enum value '{0}'", value.Percent_0.Name));
            }

            // pH keeps its lower-case p and upper-case H in the expected name, so a PH label taken
            // from the property name would fail the case-sensitive comparison.
            if (value.PH_0.Name != "$COMBOBOX_UnitCodes_Analytic_pH_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'pH_0' was expected for property PH_0, found enum value '{0}'", value.PH_0.Name));
            }
        }

        /// <summary>
        /// A single-option combobox: only the rpm name is checked, with index 0.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_AngularVelocity(COMBOBOX_UnitCodes_AngularVelocity value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The label rpm is lower-case in the expected name, while the property name starts
            // with a capital R.
            if (value.Rpm_0.Name != "$COMBOBOX_UnitCodes_AngularVelocity_rpm_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'rpm_0' was expected for property Rpm_0, found enum value '{0}'", value.Rpm_0.Name));
            }
        }

        /// <summary>
        /// Checks the three conductance options at indices 0 to 2. The first expected name contains
        /// the micro sign, and ordinal comparison matches character codes exactly, so an incoming
        /// name with a visually similar but different character fails.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Conductance(COMBOBOX_UnitCodes_Conductance value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The property identifier and the expected label both begin with a mu-like character.
            // Only the string literal takes part in the check; the identifier's spelling does not.
            if (value.ΜS_0.Name != "$COMBOBOX_UnitCodes_Conductance_µS_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'µS_0' was expected for property ΜS_0, found enum value '{0}'", value.ΜS_0.Name));
            }

            if (value.S_1.Name != "$COMBOBOX_UnitCodes_Conductance_S_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'S_1' was expected for property S_1, found enum value '{0}'", value.S_1.Name));
            }

            // The third option's label mS differs from the first option's µS only in its first
            // character, so each member must carry its own name. Swapping the two members fails at
            // index 0.
            if (value.MS_2.Name != "$COMBOBOX_UnitCodes_Conductance_mS_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'mS_2' was expected for property MS_2, found enum value '{0}'", value.MS_2.Name));
            }
        }

        /// <summary>
        /// Checks four conductivity options whose labels contain a slash. Property names spell the
        /// slash as _Per_, but the expected enum names keep the literal slash; for example,
        /// MS_Per_cm_0 must carry the name $COMBOBOX_UnitCodes_Conductivity_mS/cm_0.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Conductivity(COMBOBOX_UnitCodes_Conductivity value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            if (value.MS_Per_cm_0.Name != "$COMBOBOX_UnitCodes_Conductivity_mS/cm_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'mS/cm_0' was expected for property MS_Per_cm_0, found enum value '{0}'", value.MS_Per_cm_0.Name));
            }

            // The micro sign appears again: the label µS/cm at index 1 must match character for
            // character.
            if (value.ΜS_Per_cm_1.Name != "$COMBOBOX_UnitCodes_Conductivity_µS/cm_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'µS/cm_1' was expected for property ΜS_Per_cm_1, found enum value '{0}'", value.ΜS_Per_cm_1.Name));
            }

            // The label S/cm at index 2 is the shortest of the four, but it is still compared as a
            // full string, prefix and index included.
            if (value.S_Per_cm_2.Name != "$COMBOBOX_UnitCodes_Conductivity_S/cm_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'S/cm_2' was expected for property S_Per_cm_2, found enum value '{0}'", value.S_Per_cm_2.Name));
            }

            // Index 3 switches the denominator from cm to m, so mS/cm_0 and mS/m_3 are distinct
            // names that the code tells apart only by the full string.
            if (value.MS_Per_m_3.Name != "$COMBOBOX_UnitCodes_Conductivity_mS/m_3")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'mS/m_3' was expected for property MS_Per_m_3, found enum value '{0}'", value.MS_Per_m_3.Name));
            }
        }

        /// <summary>
        /// Checks two current options, mA at index 0 and A at index 1. As elsewhere, only the Name
        /// of each member is read and compared.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Current(COMBOBOX_UnitCodes_Current value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // mA keeps its lower-case m, while the property name MA_0 capitalises it.
            if (value.MA_0.Name != "$COMBOBOX_UnitCodes_Current_mA_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'mA_0' was expected for property MA_0, found enum value '{0}'", value.MA_0.Name));
            }

            if (value.A_1.Name != "$COMBOBOX_UnitCodes_Current_A_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'A_1' was expected for property A_1, found enum value '{0}'", value.A_1.Name));
            }
        }

        /// <summary>
        /// Checks six length options, indices 0 to 5, in index order. All labels here are plain
        /// ASCII letters, so a check fails only on a differing letter, case, prefix or index.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Length(COMBOBOX_UnitCodes_Length value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // Metre, centimetre and millimetre come first at indices 0 to 2, followed by the three
            // other length units at 3 to 5.
            if (value.M_0.Name != "$COMBOBOX_UnitCodes_Length_m_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'm_0' was expected for property M_0, found enum value '{0}'", value.M_0.Name));
            }

            if (value.Cm_1.Name != "$COMBOBOX_UnitCodes_Length_cm_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'cm_1' was expected for property Cm_1, found enum value '{0}'", value.Cm_1.Name));
            }

            if (value.Mm_2.Name != "$COMBOBOX_UnitCodes_Length_mm_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'mm_2' was expected for property Mm_2, found enum value '{0}'", value.Mm_2.Name));
            }

            if (value.Ft_3.Name != "$COMBOBOX_UnitCodes_Length_ft_3")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'ft_3' was expected for property Ft_3, found enum value '{0}'", value.Ft_3.Name));
            }

            // The label in at index 4 is checked the same way as the others. The property is In_4
            // with a capital I, while the expected name uses lower-case in.
            if (value.In_4.Name != "$COMBOBOX_UnitCodes_Length_in_4")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'in_4' was expected for property In_4, found enum value '{0}'", value.In_4.Name));
            }

            if (value.Yd_5.Name != "$COMBOBOX_UnitCodes_Length_yd_5")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'yd_5' was expected for property Yd_5, found enum value '{0}'", value.Yd_5.Name));
            }
        }

        /// <summary>
        /// Checks four mass options, indices 0 to 3: metric units first, then the two others. Each
        /// check throws on its own as soon as its name differs.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Mass(COMBOBOX_UnitCodes_Mass value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The label g is a single lower-case letter, so a name ending in G_0 fails the
            // case-sensitive comparison.
            if (value.G_0.Name != "$COMBOBOX_UnitCodes_Mass_g_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'g_0' was expected for property G_0, found enum value '{0}'", value.G_0.Name));
            }

            if (value.Kg_1.Name != "$COMBOBOX_UnitCodes_Mass_kg_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'kg_1' was expected for property Kg_1, found enum value '{0}'", value.Kg_1.Name));
            }

            if (value.Lb_2.Name != "$COMBOBOX_UnitCodes_Mass_lb_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'lb_2' was expected for property Lb_2, found enum value '{0}'", value.Lb_2.Name));
            }

            if (value.Oz_3.Name != "$COMBOBOX_UnitCodes_Mass_oz_3")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'oz_3' was expected for property Oz_3, found enum value '{0}'", value.Oz_3.Name));
            }
        }

        /// <summary>
        /// Checks five mass-flow options at indices 0 to 4. Each label combines a mass unit and a
        /// time unit with a slash; for example, Lb_Per_h_4 must be named
        /// $COMBOBOX_UnitCodes_MassFlow_lb/h_4.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_MassFlow(COMBOBOX_UnitCodes_MassFlow value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The first two options share the kg numerator and differ only in the time unit after
            // the slash.
            if (value.Kg_Per_s_0.Name != "$COMBOBOX_UnitCodes_MassFlow_kg/s_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'kg/s_0' was expected for property Kg_Per_s_0, found enum value '{0}'", value.Kg_Per_s_0.Name));
            }

            if (value.Kg_Per_min_1.Name != "$COMBOBOX_UnitCodes_MassFlow_kg/min_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'kg/min_1' was expected for property Kg_Per_min_1, found enum value '{0}'", value.Kg_Per_min_1.Name));
            }

            if (value.Lb_Per_s_2.Name != "$COMBOBOX_UnitCodes_MassFlow_lb/s_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'lb/s_2' was expected for property Lb_Per_s_2, found enum value '{0}'", value.Lb_Per_s_2.Name));
            }

            if (value.Lb_Per_min_3.Name != "$COMBOBOX_UnitCodes_MassFlow_lb/min_3")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'lb/min_3' was expected for property Lb_Per_min_3, found enum value '{0}'", value.Lb_Per_min_3.Name));
            }

            if (value.Lb_Per_h_4.Name != "$COMBOBOX_UnitCodes_MassFlow_lb/h_4")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'lb/h_4' was expected for property Lb_Per_h_4, found enum value '{0}'", value.Lb_Per_h_4.Name));
            }
        }

        /// <summary>
        /// Single-option check for mass per volume. The expected name ends in the superscript-three
        /// sign followed directly by an underscore, with no index digit, so an incoming name built
        /// with an index, such as kg/m³_0, would not match.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_MassPerVolume(COMBOBOX_UnitCodes_MassPerVolume value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The superscript three must be the same character in the incoming name; an ordinary
            // digit 3 after m fails.
            if (value.Kg_Per_m_Cube.Name != "$COMBOBOX_UnitCodes_MassPerVolume_kg/m³_")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'kg/m³_' was expected for property Kg_Per_m_Cube, found enum value '{0}'", value.Kg_Per_m_Cube.Name));
            }
        }

        /// <summary>
        /// Checks three power options at indices 0 to 2. The expected names keep kW with a
        /// lower-case k and MW with an upper-case M, a difference the property names KW_1 and MW_2
        /// do not show.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Power(COMBOBOX_UnitCodes_Power value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The label W is a single upper-case letter at index 0.
            if (value.W_0.Name != "$COMBOBOX_UnitCodes_Power_W_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'W_0' was expected for property W_0, found enum value '{0}'", value.W_0.Name));
            }

            if (value.KW_1.Name != "$COMBOBOX_UnitCodes_Power_kW_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'kW_1' was expected for property KW_1, found enum value '{0}'", value.KW_1.Name));
            }

            if (value.MW_2.Name != "$COMBOBOX_UnitCodes_Power_MW_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'MW_2' was expected for property MW_2, found enum value '{0}'", value.MW_2.Name));
            }
        }

        /// <summary>
        /// Checks seven pressure options at indices 0 through 6. Each name is checked in order, and
        /// the first mismatch is the one reported.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Pressure(COMBOBOX_UnitCodes_Pressure value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // atm and bar are lower-case in their expected names, while their property names are
            // capitalised.
            if (value.Atm_0.Name != "$COMBOBOX_UnitCodes_Pressure_atm_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'atm_0' was expected for property Atm_0, found enum value '{0}'", value.Atm_0.Name));
            }

            if (value.Bar_1.Name != "$COMBOBOX_UnitCodes_Pressure_bar_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'bar_1' was expected for property Bar_1, found enum value '{0}'", value.Bar_1.Name));
            }

            if (value.Mbar_2.Name != "$COMBOBOX_UnitCodes_Pressure_mbar_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'mbar_2' was expected for property Mbar_2, found enum value '{0}'", value.Mbar_2.Name));
            }

            if (value.Pa_3.Name != "$COMBOBOX_UnitCodes_Pressure_Pa_3")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'Pa_3' was expected for property Pa_3, found enum value '{0}'", value.Pa_3.Name));
            }

            if (value.KPa_4.Name != "$COMBOBOX_UnitCodes_Pressure_kPa_4")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'kPa_4' was expected for property KPa_4, found enum value '{0}'", value.KPa_4.Name));
            }

            // The expected label is Mpa with a lower-case a, so an incoming name spelled MPa would
            // be rejected by the ordinal comparison.
            if (value.Mpa_5.Name != "$COMBOBOX_UnitCodes_Pressure_Mpa_5")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'Mpa_5' was expected for property Mpa_5, found enum value '{0}'", value.Mpa_5.Name));
            }

            if (value.Psi_6.Name != "$COMBOBOX_UnitCodes_Pressure_psi_6")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'psi_6' was expected for property Psi_6, found enum value '{0}'", value.Psi_6.Name));
            }
        }

        /// <summary>
        /// Checks three temperature options. The first two labels begin with the degree sign, which
        /// must be the exact same character in the incoming name. K at index 2 carries no degree
        /// sign.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Temperature(COMBOBOX_UnitCodes_Temperature value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The property Degree_C_0 spells the degree sign out in words, but the expected name
            // contains the sign itself.
            if (value.Degree_C_0.Name != "$COMBOBOX_UnitCodes_Temperature_°C_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named '°C_0' was expected for property Degree_C_0, found enum value '{0}'", value.Degree_C_0.Name));
            }

            if (value.Degree_F_1.Name != "$COMBOBOX_UnitCodes_Temperature_°F_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named '°F_1' was expected for property Degree_F_1, found enum value '{0}'", value.Degree_F_1.Name));
            }

            if (value.K_2.Name != "$COMBOBOX_UnitCodes_Temperature_K_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'K_2' was expected for property K_2, found enum value '{0}'", value.K_2.Name));
            }
        }

        /// <summary>
        /// Checks two velocity options whose labels spell out _per_ rather than using a slash,
        /// unlike the flow validators. m_per_s_0 is therefore the literal expected label.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Velocity(COMBOBOX_UnitCodes_Velocity value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // m_per_s_0 and m_per_h_1 differ only in the time letter and the index, so a swapped
            // pair fails on the first check.
            if (value.M_per_s_0.Name != "$COMBOBOX_UnitCodes_Velocity_m_per_s_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'm_per_s_0' was expected for property M_per_s_0, found enum value '{0}'", value.M_per_s_0.Name));
            }

            if (value.M_per_h_1.Name != "$COMBOBOX_UnitCodes_Velocity_m_per_h_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'm_per_h_1' was expected for property M_per_h_1, found enum value '{0}'", value.M_per_h_1.Name));
            }
        }

        /// <summary>
        /// Checks eight volume options, indices 0 to 7, the most of any combobox validated here.
        /// Labels for cubic units include the superscript three, while L, HL, gal, cl and ml are
        /// plain letters.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_Volume(COMBOBOX_UnitCodes_Volume value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // m³ at index 0 needs the superscript three to match exactly, as in the
            // mass-per-volume check.
            if (value.M_Cube_0.Name != "$COMBOBOX_UnitCodes_Volume_m³_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'm³_0' was expected for property M_Cube_0, found enum value '{0}'", value.M_Cube_0.Name));
            }

            if (value.L_1.Name != "$COMBOBOX_UnitCodes_Volume_L_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'L_1' was expected for property L_1, found enum value '{0}'", value.L_1.Name));
            }

            if (value.HL_2.Name != "$COMBOBOX_UnitCodes_Volume_HL_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'HL_2' was expected for property HL_2, found enum value '{0}'", value.HL_2.Name));
            }

            // in³ at index 3 and ft³ at index 4 both rely on the superscript three matching
            // exactly.
            if (value.In_Cube_3.Name != "$COMBOBOX_UnitCodes_Volume_in³_3")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'in³_3' was expected for property In_Cube_3, found enum value '{0}'", value.In_Cube_3.Name));
            }

            if (value.Ft_Cube_4.Name != "$COMBOBOX_UnitCodes_Volume_ft³_4")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'ft³_4' was expected for property Ft_Cube_4, found enum value '{0}'", value.Ft_Cube_4.Name));
            }

            if (value.Gal_5.Name != "$COMBOBOX_UnitCodes_Volume_gal_5")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'gal_5' was expected for property Gal_5, found enum value '{0}'", value.Gal_5.Name));
            }

            if (value.Cl_6.Name != "$COMBOBOX_UnitCodes_Volume_cl_6")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'cl_6' was expected for property Cl_6, found enum value '{0}'", value.Cl_6.Name));
            }

            if (value.Ml_7.Name != "$COMBOBOX_UnitCodes_Volume_ml_7")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'ml_7' was expected for property Ml_7, found enum value '{0}'", value.Ml_7.Name));
            }
        }

        /// <summary>
        /// Checks seven volume-flow options at indices 0 to 6. Each label combines a volume unit
        /// with a slash and a time unit; for example, Gal_Per_min_6 must be named
        /// $COMBOBOX_UnitCodes_VolumeFlow_gal/min_6.
        /// </summary>
        public void Validate_COMBOBOX_UnitCodes_VolumeFlow(COMBOBOX_UnitCodes_VolumeFlow value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The three cubic-metre options come first, at indices 0 to 2, and differ only in the
            // time unit after the slash.
            if (value.M_Cube_Per_s_0.Name != "$COMBOBOX_UnitCodes_VolumeFlow_m³/s_0")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'm³/s_0' was expected for property M_Cube_Per_s_0, found enum value '{0}'", value.M_Cube_Per_s_0.Name));
            }

            if (value.M_Cube_Per_min_1.Name != "$COMBOBOX_UnitCodes_VolumeFlow_m³/min_1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'm³/min_1' was expected for property M_Cube_Per_min_1, found enum value '{0}'", value.M_Cube_Per_min_1.Name));
            }

            if (value.M_Cube_Per_h_2.Name != "$COMBOBOX_UnitCodes_VolumeFlow_m³/h_2")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'm³/h_2' was expected for property M_Cube_Per_h_2, found enum value '{0}'", value.M_Cube_Per_h_2.Name));
            }

            if (value.Ft_Cube_Per_min_3.Name != "$COMBOBOX_UnitCodes_VolumeFlow_ft³/min_3")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'ft³/min_3' was expected for property Ft_Cube_Per_min_3, found enum value '{0}'", value.Ft_Cube_Per_min_3.Name));
            }

            if (value.Ft_Cube_Per_s_4.Name != "$COMBOBOX_UnitCodes_VolumeFlow_ft³/s_4")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'ft³/s_4' was expected for property Ft_Cube_Per_s_4, found enum value '{0}'", value.Ft_Cube_Per_s_4.Name));
            }

            if (value.Gal_Per_s_5.Name != "$COMBOBOX_UnitCodes_VolumeFlow_gal/s_5")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'gal/s_5' was expected for property Gal_Per_s_5, found enum value '{0}'", value.Gal_Per_s_5.Name));
            }

            if (value.Gal_Per_min_6.Name != "$COMBOBOX_UnitCodes_VolumeFlow_gal/min_6")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Enum value named 'gal/min_6' was expected for property Gal_Per_min_6, found enum value '{0}'", value.Gal_Per_min_6.Name));
            }
        }

        /// <summary>
        /// Checks the marker and then fifty raw/adjusted argument pairs, indices 0 to 49, by
        /// comparing each member's Id string. The expected Ids follow a fixed stride: RawValue_n
        /// must have Id 10003 + 4n, and AdjustedValue_n must have the next number, 10004 + 4n. For
        /// n = 10 that gives 10043 and 10044; for n = 49 it gives 10199 and 10200. Ids are compared
        /// as strings, with no numeric parsing.
        /// </summary>
        public void Validate_STRUCT_ConversionEdit_Table_Entries(STRUCT_ConversionEdit_Table_Entries value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // This is the entry-section marker. It is an exact match, as in the other sections,
            // and it is checked before any Id is read.
            if (value.COM_READ_START.Value != "COM_READ_START")
            {
                // The member itself, not its Value, is formatted into the message.
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Value 'COM_READ_START' expected for property COM_READ_START, found value '{0}'", value.COM_READ_START));
            }

            // The raw and adjusted Ids of one pair are consecutive, and the next pair starts four
            // higher. Pair 0 uses 10003 and 10004, and pair 1 jumps to 10007 and 10008.
            if (value.RawValue_0.Id != "10003")
            {
                // The message names the expected argument by label, with a double-underscore
                // prefix, and reports the Id actually found rather than the expected Id.
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_0' expected for property RawValue_0, found argument '{0}'", value.RawValue_0.Id));
            }

            // The adjusted Id is always the raw Id of the same pair plus one, here 10003 + 1 =
            // 10004.
            if (value.AdjustedValue_0.Id != "10004")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_0' expected for property AdjustedValue_0, found argument '{0}'", value.AdjustedValue_0.Id));
            }

            if (value.RawValue_1.Id != "10007")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_1' expected for property RawValue_1, found argument '{0}'", value.RawValue_1.Id));
            }

            if (value.AdjustedValue_1.Id != "10008")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_1' expected for property AdjustedValue_1, found argument '{0}'", value.AdjustedValue_1.Id));
            }

            if (value.RawValue_2.Id != "10011")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_2' expected for property RawValue_2, found argument '{0}'", value.RawValue_2.Id));
            }

            if (value.AdjustedValue_2.Id != "10012")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_2' expected for property AdjustedValue_2, found argument '{0}'", value.AdjustedValue_2.Id));
            }

            if (value.RawValue_3.Id != "10015")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_3' expected for property RawValue_3, found argument '{0}'", value.RawValue_3.Id));
            }

            if (value.AdjustedValue_3.Id != "10016")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_3' expected for property AdjustedValue_3, found argument '{0}'", value.AdjustedValue_3.Id));
            }

            if (value.RawValue_4.Id != "10019")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_4' expected for property RawValue_4, found argument '{0}'", value.RawValue_4.Id));
            }

            if (value.AdjustedValue_4.Id != "10020")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_4' expected for property AdjustedValue_4, found argument '{0}'", value.AdjustedValue_4.Id));
            }

            if (value.RawValue_5.Id != "10023")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_5' expected for property RawValue_5, found argument '{0}'", value.RawValue_5.Id));
            }

            if (value.AdjustedValue_5.Id != "10024")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_5' expected for property AdjustedValue_5, found argument '{0}'", value.AdjustedValue_5.Id));
            }

            if (value.RawValue_6.Id != "10027")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_6' expected for property RawValue_6, found argument '{0}'", value.RawValue_6.Id));
            }

            if (value.AdjustedValue_6.Id != "10028")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_6' expected for property AdjustedValue_6, found argument '{0}'", value.AdjustedValue_6.Id));
            }

            if (value.RawValue_7.Id != "10031")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_7' expected for property RawValue_7, found argument '{0}'", value.RawValue_7.Id));
            }

            if (value.AdjustedValue_7.Id != "10032")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_7' expected for property AdjustedValue_7, found argument '{0}'", value.AdjustedValue_7.Id));
            }

            if (value.RawValue_8.Id != "10035")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_8' expected for property RawValue_8, found argument '{0}'", value.RawValue_8.Id));
            }

            if (value.AdjustedValue_8.Id != "10036")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_8' expected for property AdjustedValue_8, found argument '{0}'", value.AdjustedValue_8.Id));
            }

            if (value.RawValue_9.Id != "10039")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_9' expected for property RawValue_9, found argument '{0}'", value.RawValue_9.Id));
            }

            if (value.AdjustedValue_9.Id != "10040")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_9' expected for property AdjustedValue_9, found argument '{0}'", value.AdjustedValue_9.Id));
            }

            // Pair 10: 10003 + 4 × 10 = 10043, and the adjusted Id below is 10044. The stride is
            // the same for every pair.
            if (value.RawValue_10.Id != "10043")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_10' expected for property RawValue_10, found argument '{0}'", value.RawValue_10.Id));
            }

            if (value.AdjustedValue_10.Id != "10044")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_10' expected for property AdjustedValue_10, found argument '{0}'", value.AdjustedValue_10.Id));
            }

            if (value.RawValue_11.Id != "10047")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_11' expected for property RawValue_11, found argument '{0}'", value.RawValue_11.Id));
            }

            if (value.AdjustedValue_11.Id != "10048")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_11' expected for property AdjustedValue_11, found argument '{0}'", value.AdjustedValue_11.Id));
            }

            if (value.RawValue_12.Id != "10051")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_12' expected for property RawValue_12, found argument '{0}'", value.RawValue_12.Id));
            }

            if (value.AdjustedValue_12.Id != "10052")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_12' expected for property AdjustedValue_12, found argument '{0}'", value.AdjustedValue_12.Id));
            }

            if (value.RawValue_13.Id != "10055")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_13' expected for property RawValue_13, found argument '{0}'", value.RawValue_13.Id));
            }

            if (value.AdjustedValue_13.Id != "10056")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_13' expected for property AdjustedValue_13, found argument '{0}'", value.AdjustedValue_13.Id));
            }

            if (value.RawValue_14.Id != "10059")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_14' expected for property RawValue_14, found argument '{0}'", value.RawValue_14.Id));
            }

            if (value.AdjustedValue_14.Id != "10060")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_14' expected for property AdjustedValue_14, found argument '{0}'", value.AdjustedValue_14.Id));
            }

            if (value.RawValue_15.Id != "10063")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_15' expected for property RawValue_15, found argument '{0}'", value.RawValue_15.Id));
            }

            if (value.AdjustedValue_15.Id != "10064")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_15' expected for property AdjustedValue_15, found argument '{0}'", value.AdjustedValue_15.Id));
            }

            if (value.RawValue_16.Id != "10067")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_16' expected for property RawValue_16, found argument '{0}'", value.RawValue_16.Id));
            }

            if (value.AdjustedValue_16.Id != "10068")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_16' expected for property AdjustedValue_16, found argument '{0}'", value.AdjustedValue_16.Id));
            }

            if (value.RawValue_17.Id != "10071")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_17' expected for property RawValue_17, found argument '{0}'", value.RawValue_17.Id));
            }

            if (value.AdjustedValue_17.Id != "10072")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_17' expected for property AdjustedValue_17, found argument '{0}'", value.AdjustedValue_17.Id));
            }

            if (value.RawValue_18.Id != "10075")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_18' expected for property RawValue_18, found argument '{0}'", value.RawValue_18.Id));
            }

            if (value.AdjustedValue_18.Id != "10076")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_18' expected for property AdjustedValue_18, found argument '{0}'", value.AdjustedValue_18.Id));
            }

            if (value.RawValue_19.Id != "10079")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_19' expected for property RawValue_19, found argument '{0}'", value.RawValue_19.Id));
            }

            if (value.AdjustedValue_19.Id != "10080")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_19' expected for property AdjustedValue_19, found argument '{0}'", value.AdjustedValue_19.Id));
            }

            // Pair 20: 10003 + 80 = 10083, and 10084 below.
            if (value.RawValue_20.Id != "10083")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_20' expected for property RawValue_20, found argument '{0}'", value.RawValue_20.Id));
            }

            if (value.AdjustedValue_20.Id != "10084")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_20' expected for property AdjustedValue_20, found argument '{0}'", value.AdjustedValue_20.Id));
            }

            if (value.RawValue_21.Id != "10087")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_21' expected for property RawValue_21, found argument '{0}'", value.RawValue_21.Id));
            }

            if (value.AdjustedValue_21.Id != "10088")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_21' expected for property AdjustedValue_21, found argument '{0}'", value.AdjustedValue_21.Id));
            }

            if (value.RawValue_22.Id != "10091")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_22' expected for property RawValue_22, found argument '{0}'", value.RawValue_22.Id));
            }

            if (value.AdjustedValue_22.Id != "10092")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_22' expected for property AdjustedValue_22, found argument '{0}'", value.AdjustedValue_22.Id));
            }

            if (value.RawValue_23.Id != "10095")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_23' expected for property RawValue_23, found argument '{0}'", value.RawValue_23.Id));
            }

            if (value.AdjustedValue_23.Id != "10096")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_23' expected for property AdjustedValue_23, found argument '{0}'", value.AdjustedValue_23.Id));
            }

            if (value.RawValue_24.Id != "10099")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_24' expected for property RawValue_24, found argument '{0}'", value.RawValue_24.Id));
            }

            if (value.AdjustedValue_24.Id != "10100")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_24' expected for property AdjustedValue_24, found argument '{0}'", value.AdjustedValue_24.Id));
            }

            if (value.RawValue_25.Id != "10103")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_25' expected for property RawValue_25, found argument '{0}'", value.RawValue_25.Id));
            }

            if (value.AdjustedValue_25.Id != "10104")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_25' expected for property AdjustedValue_25, found argument '{0}'", value.AdjustedValue_25.Id));
            }

            if (value.RawValue_26.Id != "10107")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_26' expected for property RawValue_26, found argument '{0}'", value.RawValue_26.Id));
            }

            if (value.AdjustedValue_26.Id != "10108")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_26' expected for property AdjustedValue_26, found argument '{0}'", value.AdjustedValue_26.Id));
            }

            if (value.RawValue_27.Id != "10111")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_27' expected for property RawValue_27, found argument '{0}'", value.RawValue_27.Id));
            }

            if (value.AdjustedValue_27.Id != "10112")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_27' expected for property AdjustedValue_27, found argument '{0}'", value.AdjustedValue_27.Id));
            }

            if (value.RawValue_28.Id != "10115")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_28' expected for property RawValue_28, found argument '{0}'", value.RawValue_28.Id));
            }

            if (value.AdjustedValue_28.Id != "10116")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_28' expected for property AdjustedValue_28, found argument '{0}'", value.AdjustedValue_28.Id));
            }

            if (value.RawValue_29.Id != "10119")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_29' expected for property RawValue_29, found argument '{0}'", value.RawValue_29.Id));
            }

            if (value.AdjustedValue_29.Id != "10120")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_29' expected for property AdjustedValue_29, found argument '{0}'", value.AdjustedValue_29.Id));
            }

            // Pair 30 reaches 10123 and 10124. Because the Ids are strings, a leading zero or
            // surrounding space in an incoming Id fails even if it would parse to the same number.
            if (value.RawValue_30.Id != "10123")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_30' expected for property RawValue_30, found argument '{0}'", value.RawValue_30.Id));
            }

            if (value.AdjustedValue_30.Id != "10124")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_30' expected for property AdjustedValue_30, found argument '{0}'", value.AdjustedValue_30.Id));
            }

            if (value.RawValue_31.Id != "10127")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_31' expected for property RawValue_31, found argument '{0}'", value.RawValue_31.Id));
            }

            if (value.AdjustedValue_31.Id != "10128")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_31' expected for property AdjustedValue_31, found argument '{0}'", value.AdjustedValue_31.Id));
            }

            if (value.RawValue_32.Id != "10131")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_32' expected for property RawValue_32, found argument '{0}'", value.RawValue_32.Id));
            }

            if (value.AdjustedValue_32.Id != "10132")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_32' expected for property AdjustedValue_32, found argument '{0}'", value.AdjustedValue_32.Id));
            }

            if (value.RawValue_33.Id != "10135")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_33' expected for property RawValue_33, found argument '{0}'", value.RawValue_33.Id));
            }

            if (value.AdjustedValue_33.Id != "10136")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_33' expected for property AdjustedValue_33, found argument '{0}'", value.AdjustedValue_33.Id));
            }

            if (value.RawValue_34.Id != "10139")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_34' expected for property RawValue_34, found argument '{0}'", value.RawValue_34.Id));
            }

            if (value.AdjustedValue_34.Id != "10140")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_34' expected for property AdjustedValue_34, found argument '{0}'", value.AdjustedValue_34.Id));
            }

            if (value.RawValue_35.Id != "10143")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_35' expected for property RawValue_35, found argument '{0}'", value.RawValue_35.Id));
            }

            if (value.AdjustedValue_35.Id != "10144")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_35' expected for property AdjustedValue_35, found argument '{0}'", value.AdjustedValue_35.Id));
            }

            if (value.RawValue_36.Id != "10147")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_36' expected for property RawValue_36, found argument '{0}'", value.RawValue_36.Id));
            }

            if (value.AdjustedValue_36.Id != "10148")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_36' expected for property AdjustedValue_36, found argument '{0}'", value.AdjustedValue_36.Id));
            }

            if (value.RawValue_37.Id != "10151")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_37' expected for property RawValue_37, found argument '{0}'", value.RawValue_37.Id));
            }

            if (value.AdjustedValue_37.Id != "10152")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_37' expected for property AdjustedValue_37, found argument '{0}'", value.AdjustedValue_37.Id));
            }

            if (value.RawValue_38.Id != "10155")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_38' expected for property RawValue_38, found argument '{0}'", value.RawValue_38.Id));
            }

            if (value.AdjustedValue_38.Id != "10156")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_38' expected for property AdjustedValue_38, found argument '{0}'", value.AdjustedValue_38.Id));
            }

            if (value.RawValue_39.Id != "10159")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_39' expected for property RawValue_39, found argument '{0}'", value.RawValue_39.Id));
            }

            if (value.AdjustedValue_39.Id != "10160")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_39' expected for property AdjustedValue_39, found argument '{0}'", value.AdjustedValue_39.Id));
            }

            // Pair 40: 10003 + 160 = 10163, and 10164 below.
            if (value.RawValue_40.Id != "10163")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_40' expected for property RawValue_40, found argument '{0}'", value.RawValue_40.Id));
            }

            if (value.AdjustedValue_40.Id != "10164")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_40' expected for property AdjustedValue_40, found argument '{0}'", value.AdjustedValue_40.Id));
            }

            if (value.RawValue_41.Id != "10167")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_41' expected for property RawValue_41, found argument '{0}'", value.RawValue_41.Id));
            }

            if (value.AdjustedValue_41.Id != "10168")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_41' expected for property AdjustedValue_41, found argument '{0}'", value.AdjustedValue_41.Id));
            }

            if (value.RawValue_42.Id != "10171")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_42' expected for property RawValue_42, found argument '{0}'", value.RawValue_42.Id));
            }

            if (value.AdjustedValue_42.Id != "10172")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_42' expected for property AdjustedValue_42, found argument '{0}'", value.AdjustedValue_42.Id));
            }

            if (value.RawValue_43.Id != "10175")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_43' expected for property RawValue_43, found argument '{0}'", value.RawValue_43.Id));
            }

            if (value.AdjustedValue_43.Id != "10176")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_43' expected for property AdjustedValue_43, found argument '{0}'", value.AdjustedValue_43.Id));
            }

            if (value.RawValue_44.Id != "10179")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_44' expected for property RawValue_44, found argument '{0}'", value.RawValue_44.Id));
            }

            if (value.AdjustedValue_44.Id != "10180")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_44' expected for property AdjustedValue_44, found argument '{0}'", value.AdjustedValue_44.Id));
            }

            if (value.RawValue_45.Id != "10183")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_45' expected for property RawValue_45, found argument '{0}'", value.RawValue_45.Id));
            }

            if (value.AdjustedValue_45.Id != "10184")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_45' expected for property AdjustedValue_45, found argument '{0}'", value.AdjustedValue_45.Id));
            }

            if (value.RawValue_46.Id != "10187")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_46' expected for property RawValue_46, found argument '{0}'", value.RawValue_46.Id));
            }

            if (value.AdjustedValue_46.Id != "10188")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_46' expected for property AdjustedValue_46, found argument '{0}'", value.AdjustedValue_46.Id));
            }

            if (value.RawValue_47.Id != "10191")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_47' expected for property RawValue_47, found argument '{0}'", value.RawValue_47.Id));
            }

            if (value.AdjustedValue_47.Id != "10192")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_47' expected for property AdjustedValue_47, found argument '{0}'", value.AdjustedValue_47.Id));
            }

            if (value.RawValue_48.Id != "10195")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_48' expected for property RawValue_48, found argument '{0}'", value.RawValue_48.Id));
            }

            if (value.AdjustedValue_48.Id != "10196")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_48' expected for property AdjustedValue_48, found argument '{0}'", value.AdjustedValue_48.Id));
            }

            // This is the last pair checked, index 49: 10003 + 196 = 10199, and its adjusted Id is
            // 10200.
            if (value.RawValue_49.Id != "10199")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__RawValue_49' expected for property RawValue_49, found argument '{0}'", value.RawValue_49.Id));
            }

            if (value.AdjustedValue_49.Id != "10200")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '__AdjustedValue_49' expected for property AdjustedValue_49, found argument '{0}'", value.AdjustedValue_49.Id));
            }
        }

        /// <summary>
        /// Checks the information-and-write section: a marker, then eighteen arguments identified
        /// by fixed three-digit Id strings. The checks do not run in ascending Id order, so when
        /// several Ids are wrong, the failure reported depends on the member order below rather
        /// than on Id order.
        /// </summary>
        public void Validate_STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter(STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The section's own marker text must match exactly before any Id is read.
            if (value.COM_INFORMATION_AND_WRITE_START.Value != "COM_INFORMATION_AND_WRITE_START")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Value 'COM_INFORMATION_AND_WRITE_START' expected for property COM_INFORMATION_AND_WRITE_START, found value '{0}'", value.COM_INFORMATION_AND_WRITE_START));
            }

            // Ids are compared as strings, so a member whose Id is 371 written in another textual
            // form, such as with a leading zero, fails.
            if (value.ConversionTableInformation_SelectDeviceVariable.Id != "371")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Conversion Table Information_Select Device Variable' expected for property ConversionTableInformation_SelectDeviceVariable, found argument '{0}'", value.ConversionTableInformation_SelectDeviceVariable.Id));
            }

            if (value.ConversionTableInformation_HMI_ActalNumberOfValuePairs.Id != "373")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Conversion Table Information_$HMI_ActalNumberOfValuePairs' expected for property ConversionTableInformation_HMI_ActalNumberOfValuePairs, found argument '{0}'", value.ConversionTableInformation_HMI_ActalNumberOfValuePairs.Id));
            }

            if (value.AddTableValue_ConversionTableEntry_Index.Id != "375")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Add Table Value_ConversionTableEntry_Index' expected for property AddTableValue_ConversionTableEntry_Index, found argument '{0}'", value.AddTableValue_ConversionTableEntry_Index.Id));
            }

            // The raw-value unit code argument expects 376, then the raw value itself expects 378,
            // while 377 belongs to the adjusted unit code checked two steps later. The check order
            // follows the members, not the Ids.
            if (value.AddTableValue_ConversionTableEntry_RawValue_ClassificationAndUnitCode.Id != "376")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Add Table Value_ConversionTableEntry_RawValue_ClassificationAndUnitCode' expected for property AddTableValue_ConversionTableEntry_RawValue_ClassificationAndUnitCode, found argument '{0}'", value.AddTableValue_ConversionTableEntry_RawValue_ClassificationAndUnitCode.Id));
            }

            if (value.AddTableValue_ConversionTableEntry_RawValue.Id != "378")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Add Table Value_ConversionTableEntry_RawValue' expected for property AddTableValue_ConversionTableEntry_RawValue, found argument '{0}'", value.AddTableValue_ConversionTableEntry_RawValue.Id));
            }

            if (value.AddTableValue_ConversionTableEntry_AdjustedValue_ClassificationAndUnitCode.Id != "377")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Add Table Value_ConversionTableEntry_AdjustedValue_ClassificationAndUnitCode' expected for property AddTableValue_ConversionTableEntry_AdjustedValue_ClassificationAndUnitCode, found argument '{0}'", value.AddTableValue_ConversionTableEntry_AdjustedValue_ClassificationAndUnitCode.Id));
            }

            if (value.AddTableValue_ConversionTableEntry_AdjustedValue.Id != "379")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Add Table Value_ConversionTableEntry_AdjustedValue' expected for property AddTableValue_ConversionTableEntry_AdjustedValue, found argument '{0}'", value.AddTableValue_ConversionTableEntry_AdjustedValue.Id));
            }

            // The raw and adjusted unit class arguments expect the consecutive Ids 386 and 387.
            if (value.ConversionTableInformation_HMI_RawUnitClassAndCode.Id != "386")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Conversion Table Information_$HMI_RawUnitClassAndCode' expected for property ConversionTableInformation_HMI_RawUnitClassAndCode, found argument '{0}'", value.ConversionTableInformation_HMI_RawUnitClassAndCode.Id));
            }

            if (value.ConversionTableInformation_HMI_AdjustedUnitClassAndCode.Id != "387")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Conversion Table Information_$HMI_AdjustedUnitClassAndCode' expected for property ConversionTableInformation_HMI_AdjustedUnitClassAndCode, found argument '{0}'", value.ConversionTableInformation_HMI_AdjustedUnitClassAndCode.Id));
            }

            // The delete-related arguments expect 388, then 380, then 385, again in member order
            // rather than numeric order.
            if (value.DeleteTableValue_SelectDeviceVariableForDelete.Id != "388")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Delete Table Value_Select Device Variable for delete' expected for property DeleteTableValue_SelectDeviceVariableForDelete, found argument '{0}'", value.DeleteTableValue_SelectDeviceVariableForDelete.Id));
            }

            if (value.DeleteTableValue_ConversionTableEntry_Index.Id != "380")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Delete Table Value_ConversionTableEntry_Index' expected for property DeleteTableValue_ConversionTableEntry_Index, found argument '{0}'", value.DeleteTableValue_ConversionTableEntry_Index.Id));
            }

            if (value.DeleteTableValue_NumberOfConversionTableEntriesToDelete.Id != "385")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Delete Table Value_NumberOfConversionTableEntriesToDelete' expected for property DeleteTableValue_NumberOfConversionTableEntriesToDelete, found argument '{0}'", value.DeleteTableValue_NumberOfConversionTableEntriesToDelete.Id));
            }

            // The two info arguments for raw and adjusted unit codes expect the consecutive Ids
            // 391 and 392.
            if (value.ConversionTableValues_RawValue_ClassificationAndUnitCode_Info.Id != "391")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Conversion Table Values__RawValue_ClassificationAndUnitCode_Info' expected for property ConversionTableValues_RawValue_ClassificationAndUnitCode_Info, found argument '{0}'", value.ConversionTableValues_RawValue_ClassificationAndUnitCode_Info.Id));
            }

            if (value.ConversionTableValues_AdjustedValue_ClassificationAndUnitCode_Info.Id != "392")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Conversion Table Values__AdjustedValue_ClassificationAndUnitCode_Info' expected for property ConversionTableValues_AdjustedValue_ClassificationAndUnitCode_Info, found argument '{0}'", value.ConversionTableValues_AdjustedValue_ClassificationAndUnitCode_Info.Id));
            }

            // The last four information arguments jump to 508, 534, 535 and 668. Each is a
            // separate exact check, and no range or ordering among them is assumed.
            if (value.ConversionTableValues_ActualNumberOfUsedConversionValuePairs_Info.Id != "508")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Conversion Table Values__ActualNumberOfUsedConversionValuePairs_Info' expected for property ConversionTableValues_ActualNumberOfUsedConversionValuePairs_Info, found argument '{0}'", value.ConversionTableValues_ActualNumberOfUsedConversionValuePairs_Info.Id));
            }

            // 534 and 535 form a consecutive pair for the value argument and its companion.
            if (value.ParameterForWet_DV2_Value.Id != "534")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Parameter for Wet_DV2_Value' expected for property ParameterForWet_DV2_Value, found argument '{0}'", value.ParameterForWet_DV2_Value.Id));
            }

            if (value.ParameterForWet_DV2_ClassificationAnd.Id != "535")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Parameter for Wet_DV2_ClassificationAnd' expected for property ParameterForWet_DV2_ClassificationAnd, found argument '{0}'", value.ParameterForWet_DV2_ClassificationAnd.Id));
            }

            // This is the final check of the section; passing it returns control to the entry
            // point, which moves on to the special section.
            if (value.ConversionTableInformation_HMI_SwitchConversionTableActive.Id != "668")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Conversion Table Information_$HMI_SwitchConversionTableActive' expected for property ConversionTableInformation_HMI_SwitchConversionTableActive, found argument '{0}'", value.ConversionTableInformation_HMI_SwitchConversionTableActive.Id));
            }
        }

        /// <summary>
        /// Checks the special-parameter section: its marker, then a single argument whose Id must
        /// be 374. That Id falls between 373 and 375 from the information-and-write section, but
        /// the code treats each section on its own and never compares Ids across sections.
        /// </summary>
        public void Validate_STRUCT_ConversionEdit_Communication_Special_Parameter(STRUCT_ConversionEdit_Communication_Special_Parameter value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            if (value.COM_SPECIAL_START.Value != "COM_SPECIAL_START")
            {
                // As in the other sections, the member itself, not its Value, is formatted into
                // the message.
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Value 'COM_SPECIAL_START' expected for property COM_SPECIAL_START, found value '{0}'", value.COM_SPECIAL_START));
            }

            // The only argument check in this section; a match here is enough for the section to
            // pass.
            if (value.ConversionTableInformation_HMI_FlagConversionTableValid.Id != "374")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument 'Conversion Table Information_$HMI_FlagConversionTableValid' expected for property ConversionTableInformation_HMI_FlagConversionTableValid, found argument '{0}'", value.ConversionTableInformation_HMI_FlagConversionTableValid.Id));
            }
        }

        /// <summary>
        /// Checks the device-identification section: its marker, then one argument whose Id must be
        /// the string 1. This is the last section the entry point validates.
        /// </summary>
        public void Validate_STRUCT_ConversionEdit_Device_Identification(STRUCT_ConversionEdit_Device_Identification value, HMI.Core.Infrastructure.Interfaces.IArgument[] args)
        {
            // The marker must equal DEVICE_START exactly before the Id is read.
            if (value.DEVICE_START.Value != "DEVICE_START")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Value 'DEVICE_START' expected for property DEVICE_START, found value '{0}'", value.DEVICE_START));
            }

            // This is an exact string match on 1, so an Id of 01, or 1 with surrounding
            // whitespace, is rejected because no numeric parsing is done.
            if (value.PAR_lblstTag.Id != "1")
            {
                throw new HMI.Core.Infrastructure.ContractGeneration.ValidationException(string.Format("Argument '_$PAR_lblstTag' expected for property PAR_lblstTag, found argument '{0}'", value.PAR_lblstTag.Id));
            }
        }
    }
}
