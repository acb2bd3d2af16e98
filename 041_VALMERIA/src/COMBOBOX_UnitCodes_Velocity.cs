/*
 * Builds two unit members, M_per_s_0 and M_per_h_1, on first read from the entries "0" and "1" of
 * an information set fetched once in the constructor. The argument at the given index names both
 * the class and that set. All yields the two members in key order, and Units returns All
 * unchanged.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_Velocity : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        /// <summary>
        /// Must contain at least keys "0" and "1"; this class reads no other keys.
        /// </summary>
        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        public MeasurementUnit_Member _M_per_s_0 = null;
        public MeasurementUnit_Member _M_per_h_1 = null;

        #endregion


        #region basic properties

        public string Name
        {
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_Velocity(IArgument[] arguments,
                                            int index,
                                            IEnvironment environment)
            : base(arguments, environment)
        {
            Argument = arguments[index];

            values = environment.GetInformationSet(Argument.Value);
        }

        #endregion

        #region contract properties

        /// <summary>
        /// The first read wraps values["0"] in a new member and stores it in _M_per_s_0; later
        /// reads return that object.
        /// </summary>
        public MeasurementUnit_Member M_per_s_0 { get { return _M_per_s_0 ?? (_M_per_s_0 = new MeasurementUnit_Member(values["0"])); } }
        public MeasurementUnit_Member M_per_h_1 { get { return _M_per_h_1 ?? (_M_per_h_1 = new MeasurementUnit_Member(values["1"])); } }
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return M_per_s_0;
                yield return M_per_h_1;
            }
        }

    }

}
