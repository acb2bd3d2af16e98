/*
 * Builds five unit members from an environment information set named by the argument at the given
 * index. The members map to keys "0" through "4". Each one is created from its inner dictionary on
 * first read and stored in the public field that has the same name with a leading underscore.
 * Units returns the same sequence as All, typed as IEnumerable<IMeasurementUnit>, which compiles
 * because MeasurementUnit_Member converts to IMeasurementUnit.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_MassFlow : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        /// <summary>
        /// Public, and null until the property is first read. The getter only tests for null, so a
        /// value assigned here from outside is what Kg_Per_s_0 returns.
        /// </summary>
        public MeasurementUnit_Member _Kg_Per_s_0 = null;
        public MeasurementUnit_Member _Kg_Per_min_1 = null;
        public MeasurementUnit_Member _Lb_Per_s_2 = null;
        public MeasurementUnit_Member _Lb_Per_min_3 = null;
        public MeasurementUnit_Member _Lb_Per_h_4 = null;

        #endregion


        #region basic properties

        public string Name
        {
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_MassFlow(IArgument[] arguments,
                                            int index,
                                            IEnvironment environment)
            : base(arguments, environment)
        {
            Argument = arguments[index];

            // Fetched here, but no key is read yet. A null set would only surface as a
            // NullReferenceException at the first member read.
            values = environment.GetInformationSet(Argument.Value);
        }

        #endregion

        #region contract properties

        public MeasurementUnit_Member Kg_Per_s_0 { get { return _Kg_Per_s_0 ?? (_Kg_Per_s_0 = new MeasurementUnit_Member(values["0"])); } }
        public MeasurementUnit_Member Kg_Per_min_1 { get { return _Kg_Per_min_1 ?? (_Kg_Per_min_1 = new MeasurementUnit_Member(values["1"])); } }
        public MeasurementUnit_Member Lb_Per_s_2 { get { return _Lb_Per_s_2 ?? (_Lb_Per_s_2 = new MeasurementUnit_Member(values["2"])); } }
        public MeasurementUnit_Member Lb_Per_min_3 { get { return _Lb_Per_min_3 ?? (_Lb_Per_min_3 = new MeasurementUnit_Member(values["3"])); } }
        public MeasurementUnit_Member Lb_Per_h_4 { get { return _Lb_Per_h_4 ?? (_Lb_Per_h_4 = new MeasurementUnit_Member(values["4"])); } }
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                yield return Kg_Per_s_0;
                yield return Kg_Per_min_1;
                yield return Lb_Per_s_2;
                yield return Lb_Per_min_3;
                yield return Lb_Per_h_4;
            }
        }

    }

}
