/*
 * Presents seven units as members built on demand from one information set. The argument at the
 * given index supplies both Name and the key passed to environment.GetInformationSet, and that set
 * must hold inner dictionaries under "0" to "6". Each property checks its public backing field and
 * creates the member from its entry only when the field is null, then stores it, so the dictionary
 * lookup happens once per member. All walks the seven getters in key order, and Units exposes the
 * same walk.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_Pressure : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        /// <summary>
        /// Assigned only in the constructor and read only by the seven member getters.
        /// </summary>
        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        public MeasurementUnit_Member _Atm_0 = null;
        public MeasurementUnit_Member _Bar_1 = null;
        public MeasurementUnit_Member _Mbar_2 = null;
        public MeasurementUnit_Member _Pa_3 = null;
        public MeasurementUnit_Member _KPa_4 = null;
        public MeasurementUnit_Member _Mpa_5 = null;
        public MeasurementUnit_Member _Psi_6 = null;

        #endregion


        #region basic properties

        public string Name
        {
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_Pressure(IArgument[] arguments,
                                            int index,
                                            IEnvironment environment)
            : base(arguments, environment)
        {
            Argument = arguments[index];

            values = environment.GetInformationSet(Argument.Value);
        }

        #endregion

        #region contract properties

        public MeasurementUnit_Member Atm_0 { get { return _Atm_0 ?? (_Atm_0 = new MeasurementUnit_Member(values["0"])); } }
        public MeasurementUnit_Member Bar_1 { get { return _Bar_1 ?? (_Bar_1 = new MeasurementUnit_Member(values["1"])); } }
        public MeasurementUnit_Member Mbar_2 { get { return _Mbar_2 ?? (_Mbar_2 = new MeasurementUnit_Member(values["2"])); } }
        public MeasurementUnit_Member Pa_3 { get { return _Pa_3 ?? (_Pa_3 = new MeasurementUnit_Member(values["3"])); } }
        public MeasurementUnit_Member KPa_4 { get { return _KPa_4 ?? (_KPa_4 = new MeasurementUnit_Member(values["4"])); } }
        public MeasurementUnit_Member Mpa_5 { get { return _Mpa_5 ?? (_Mpa_5 = new MeasurementUnit_Member(values["5"])); } }
        /// <summary>
        /// This getter reads the highest key used here, "6". A set with fewer entries throws
        /// KeyNotFoundException on the first read of whichever getter's key is absent; for example,
        /// Psi_6 fails for a set holding only "0" to "5".
        /// </summary>
        public MeasurementUnit_Member Psi_6 { get { return _Psi_6 ?? (_Psi_6 = new MeasurementUnit_Member(values["6"])); } }
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return Atm_0;
                yield return Bar_1;
                yield return Mbar_2;
                yield return Pa_3;
                yield return KPa_4;
                yield return Mpa_5;
                yield return Psi_6;
            }
        }

    }

}
