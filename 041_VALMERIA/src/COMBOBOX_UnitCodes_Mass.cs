/*
 * Gives the same contract shape to four units. The argument at the given index is taken in the
 * constructor, and its Value both names the class and selects the information set read from the
 * environment. Each property builds its member from the set's entry "0" to "3" on first read and
 * caches it in the matching public field, so later reads return the same object.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_Mass : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        public MeasurementUnit_Member _G_0 = null;
        public MeasurementUnit_Member _Kg_1 = null;
        public MeasurementUnit_Member _Lb_2 = null;
        public MeasurementUnit_Member _Oz_3 = null;

        #endregion


        #region basic properties

        public string Name
        {
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_Mass(IArgument[] arguments,
                                            int index,
                                            IEnvironment environment)
            : base(arguments, environment)
        {
            Argument = arguments[index];

            values = environment.GetInformationSet(Argument.Value);
        }

        #endregion

        #region contract properties

        public MeasurementUnit_Member G_0 { get { return _G_0 ?? (_G_0 = new MeasurementUnit_Member(values["0"])); } }
        /// <summary>
        /// Example: the first read of Kg_1 looks up values["1"], wraps it and stores it in _Kg_1. A
        /// second read finds _Kg_1 non-null and skips the lookup.
        /// </summary>
        public MeasurementUnit_Member Kg_1 { get { return _Kg_1 ?? (_Kg_1 = new MeasurementUnit_Member(values["1"])); } }
        public MeasurementUnit_Member Lb_2 { get { return _Lb_2 ?? (_Lb_2 = new MeasurementUnit_Member(values["2"])); } }
        public MeasurementUnit_Member Oz_3 { get { return _Oz_3 ?? (_Oz_3 = new MeasurementUnit_Member(values["3"])); } }
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                // Deferred iterator: nothing is read until enumeration starts, and each pass calls
                // the four getters again in key order.
                yield return G_0;
                yield return Kg_1;
                yield return Lb_2;
                yield return Oz_3;
            }
        }

    }

}
