/*
 * Provides three unit members, read when first needed from the information set that the argument
 * at the given index names. The constructor keeps the argument and fetches its set. W_0, KW_1 and
 * MW_2 each wrap the entry under keys "0", "1" and "2" the first time they are read and reuse that
 * instance afterwards. All yields them in that order, and Units passes All through unchanged.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_Power : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        public MeasurementUnit_Member _W_0 = null;
        public MeasurementUnit_Member _KW_1 = null;
        public MeasurementUnit_Member _MW_2 = null;

        #endregion


        #region basic properties

        public string Name
        {
            // Returns the same string that selected the information set in the constructor.
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_Power(IArgument[] arguments,
                                            int index,
                                            IEnvironment environment)
            : base(arguments, environment)
        {
            Argument = arguments[index];

            values = environment.GetInformationSet(Argument.Value);
        }

        #endregion

        #region contract properties

        public MeasurementUnit_Member W_0 { get { return _W_0 ?? (_W_0 = new MeasurementUnit_Member(values["0"])); } }
        public MeasurementUnit_Member KW_1 { get { return _KW_1 ?? (_KW_1 = new MeasurementUnit_Member(values["1"])); } }
        public MeasurementUnit_Member MW_2 { get { return _MW_2 ?? (_MW_2 = new MeasurementUnit_Member(values["2"])); } }
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                // Each yield reads through the caching getter, so repeated enumerations return the
                // same three objects.
                yield return W_0;
                yield return KW_1;
                yield return MW_2;
            }
        }

    }

}
