/*
 * Exposes one unit class, picked by the argument at the given index, as six unit members that are
 * built only when first read and are backed by a string-keyed information set. The constructor
 * stores that argument and fetches its set from the environment. Each member property wraps the
 * inner dictionary under its own key, "0" through "5", the first time it is read and keeps that
 * instance. Units and All hand callers the six members in key order.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_Length : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        /// <summary>
        /// Fetched once in the constructor, and the properties read keys "0" to "5" from it. A
        /// missing key fails with KeyNotFoundException only when that property is first read, not
        /// during construction.
        /// </summary>
        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        public MeasurementUnit_Member _M_0 = null;
        public MeasurementUnit_Member _Cm_1 = null;
        public MeasurementUnit_Member _Mm_2 = null;
        public MeasurementUnit_Member _Ft_3 = null;
        public MeasurementUnit_Member _In_4 = null;
        public MeasurementUnit_Member _Yd_5 = null;

        #endregion


        #region basic properties

        public string Name
        {
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_Length(IArgument[] arguments,
                                            int index,
                                            IEnvironment environment)
            : base(arguments, environment)
        {
            // Chosen after the base constructor has run with the whole array. An index outside the
            // array throws IndexOutOfRangeException before the set is fetched.
            Argument = arguments[index];

            values = environment.GetInformationSet(Argument.Value);
        }

        #endregion

        #region contract properties

        public MeasurementUnit_Member M_0 { get { return _M_0 ?? (_M_0 = new MeasurementUnit_Member(values["0"])); } }
        public MeasurementUnit_Member Cm_1 { get { return _Cm_1 ?? (_Cm_1 = new MeasurementUnit_Member(values["1"])); } }
        public MeasurementUnit_Member Mm_2 { get { return _Mm_2 ?? (_Mm_2 = new MeasurementUnit_Member(values["2"])); } }
        public MeasurementUnit_Member Ft_3 { get { return _Ft_3 ?? (_Ft_3 = new MeasurementUnit_Member(values["3"])); } }
        public MeasurementUnit_Member In_4 { get { return _In_4 ?? (_In_4 = new MeasurementUnit_Member(values["4"])); } }
        public MeasurementUnit_Member Yd_5 { get { return _Yd_5 ?? (_Yd_5 = new MeasurementUnit_Member(values["5"])); } }
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return M_0;
                yield return Cm_1;
                yield return Mm_2;
                yield return Ft_3;
                yield return In_4;
                yield return Yd_5;
            }
        }

    }

}
