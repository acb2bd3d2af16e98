/*
 * Offers seven units as cached members over one information set from the environment, chosen by
 * the value of the argument at the given index. Each property maps to the key in its suffix, "0"
 * to "6", and builds a MeasurementUnit_Member from that inner dictionary on first read. It keeps
 * the member in the public field that has the same name with a leading underscore. All yields the
 * members in key order, and Units returns the same iterator typed as
 * IEnumerable<IMeasurementUnit>.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_VolumeFlow : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        /// <summary>
        /// Filled once in the constructor. If the set is null, nothing fails until the first member
        /// getter runs, which then throws a NullReferenceException.
        /// </summary>
        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        public MeasurementUnit_Member _M_Cube_Per_s_0 = null;
        public MeasurementUnit_Member _M_Cube_Per_min_1 = null;
        public MeasurementUnit_Member _M_Cube_Per_h_2 = null;
        public MeasurementUnit_Member _Ft_Cube_Per_min_3 = null;
        public MeasurementUnit_Member _Ft_Cube_Per_s_4 = null;
        public MeasurementUnit_Member _Gal_Per_s_5 = null;
        public MeasurementUnit_Member _Gal_Per_min_6 = null;

        #endregion


        #region basic properties

        public string Name
        {
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_VolumeFlow(IArgument[] arguments,
                                            int index,
                                            IEnvironment environment)
            : base(arguments, environment)
        {
            // The index must lie within arguments; the same array has already been handed to the
            // base constructor.
            Argument = arguments[index];

            values = environment.GetInformationSet(Argument.Value);
        }

        #endregion

        #region contract properties

        public MeasurementUnit_Member M_Cube_Per_s_0 { get { return _M_Cube_Per_s_0 ?? (_M_Cube_Per_s_0 = new MeasurementUnit_Member(values["0"])); } }
        public MeasurementUnit_Member M_Cube_Per_min_1 { get { return _M_Cube_Per_min_1 ?? (_M_Cube_Per_min_1 = new MeasurementUnit_Member(values["1"])); } }
        public MeasurementUnit_Member M_Cube_Per_h_2 { get { return _M_Cube_Per_h_2 ?? (_M_Cube_Per_h_2 = new MeasurementUnit_Member(values["2"])); } }
        public MeasurementUnit_Member Ft_Cube_Per_min_3 { get { return _Ft_Cube_Per_min_3 ?? (_Ft_Cube_Per_min_3 = new MeasurementUnit_Member(values["3"])); } }
        public MeasurementUnit_Member Ft_Cube_Per_s_4 { get { return _Ft_Cube_Per_s_4 ?? (_Ft_Cube_Per_s_4 = new MeasurementUnit_Member(values["4"])); } }
        public MeasurementUnit_Member Gal_Per_s_5 { get { return _Gal_Per_s_5 ?? (_Gal_Per_s_5 = new MeasurementUnit_Member(values["5"])); } }
        public MeasurementUnit_Member Gal_Per_min_6 { get { return _Gal_Per_min_6 ?? (_Gal_Per_min_6 = new MeasurementUnit_Member(values["6"])); } }
        /// <summary>
        /// Covariance of IEnumerable&lt;T&gt; lets the member sequence pass as
        /// IEnumerable&lt;IMeasurementUnit&gt; without copying it.
        /// </summary>
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                // Example: enumerating once builds all seven members, and a second enumeration
                // returns the same seven instances without touching values.
                yield return M_Cube_Per_s_0;
                yield return M_Cube_Per_min_1;
                yield return M_Cube_Per_h_2;
                yield return Ft_Cube_Per_min_3;
                yield return Ft_Cube_Per_s_4;
                yield return Gal_Per_s_5;
                yield return Gal_Per_min_6;
            }
        }

    }

}
