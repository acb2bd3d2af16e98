/*
 * Exposes three unit members from the information set that the indexed argument names, creating
 * each one only when first needed. The constructor resolves the argument and the set. Degree_C_0,
 * Degree_F_1 and K_2 each create their member from entries "0", "1" and "2" on first access and
 * return the cached instance afterwards. Units and All share one iterator over them in that order.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_Temperature : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        public MeasurementUnit_Member _Degree_C_0 = null;
        public MeasurementUnit_Member _Degree_F_1 = null;
        public MeasurementUnit_Member _K_2 = null;

        #endregion


        #region basic properties

        public string Name
        {
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_Temperature(IArgument[] arguments,
                                            int index,
                                            IEnvironment environment)
            : base(arguments, environment)
        {
            // Stored before the set is fetched because its Value is the lookup key; Name reads the
            // same property.
            Argument = arguments[index];

            values = environment.GetInformationSet(Argument.Value);
        }

        #endregion

        #region contract properties

        public MeasurementUnit_Member Degree_C_0 { get { return _Degree_C_0 ?? (_Degree_C_0 = new MeasurementUnit_Member(values["0"])); } }
        public MeasurementUnit_Member Degree_F_1 { get { return _Degree_F_1 ?? (_Degree_F_1 = new MeasurementUnit_Member(values["1"])); } }
        public MeasurementUnit_Member K_2 { get { return _K_2 ?? (_K_2 = new MeasurementUnit_Member(values["2"])); } }
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return Degree_C_0;
                yield return Degree_F_1;
                // A caller that stops early, as Take(2) or First does, never reaches this yield,
                // so K_2 stays unbuilt.
                yield return K_2;
            }
        }

    }

}
