/*
 * Serves eight unit members backed by the information set that the argument at the given index
 * names. The constructor runs the base with all arguments, keeps the selected one, and fetches its
 * set from the environment. Every property reads the entry whose key equals its numeric suffix,
 * "0" through "7", wraps it in a MeasurementUnit_Member only on first access, and stores it in its
 * public field. All enumerates the eight getters in key order, so enumerating it builds any member
 * not yet created, and Units returns that sequence.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_Volume : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        /// <summary>
        /// Null until the matching property is read. The eight fields here pair one to one with
        /// keys "0" to "7".
        /// </summary>
        public MeasurementUnit_Member _M_Cube_0 = null;
        public MeasurementUnit_Member _L_1 = null;
        public MeasurementUnit_Member _HL_2 = null;
        public MeasurementUnit_Member _In_Cube_3 = null;
        public MeasurementUnit_Member _Ft_Cube_4 = null;
        public MeasurementUnit_Member _Gal_5 = null;
        public MeasurementUnit_Member _Cl_6 = null;
        public MeasurementUnit_Member _Ml_7 = null;

        #endregion


        #region basic properties

        public string Name
        {
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_Volume(IArgument[] arguments,
                                            int index,
                                            IEnvironment environment)
            : base(arguments, environment)
        {
            Argument = arguments[index];

            values = environment.GetInformationSet(Argument.Value);
        }

        #endregion

        #region contract properties

        public MeasurementUnit_Member M_Cube_0 { get { return _M_Cube_0 ?? (_M_Cube_0 = new MeasurementUnit_Member(values["0"])); } }
        public MeasurementUnit_Member L_1 { get { return _L_1 ?? (_L_1 = new MeasurementUnit_Member(values["1"])); } }
        public MeasurementUnit_Member HL_2 { get { return _HL_2 ?? (_HL_2 = new MeasurementUnit_Member(values["2"])); } }
        public MeasurementUnit_Member In_Cube_3 { get { return _In_Cube_3 ?? (_In_Cube_3 = new MeasurementUnit_Member(values["3"])); } }
        public MeasurementUnit_Member Ft_Cube_4 { get { return _Ft_Cube_4 ?? (_Ft_Cube_4 = new MeasurementUnit_Member(values["4"])); } }
        public MeasurementUnit_Member Gal_5 { get { return _Gal_5 ?? (_Gal_5 = new MeasurementUnit_Member(values["5"])); } }
        public MeasurementUnit_Member Cl_6 { get { return _Cl_6 ?? (_Cl_6 = new MeasurementUnit_Member(values["6"])); } }
        /// <summary>
        /// Ml_7 reads the highest key, "7". A set lacking that key fails only here, with
        /// KeyNotFoundException, while the other seven members still build.
        /// </summary>
        public MeasurementUnit_Member Ml_7 { get { return _Ml_7 ?? (_Ml_7 = new MeasurementUnit_Member(values["7"])); } }
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return M_Cube_0;
                yield return L_1;
                yield return HL_2;
                yield return In_Cube_3;
                yield return Ft_Cube_4;
                yield return Gal_5;
                yield return Cl_6;
                // The order of these yields is the order Units hands to its callers, and it
                // matches keys "0" through "7".
                yield return Ml_7;
            }
        }

    }

}
