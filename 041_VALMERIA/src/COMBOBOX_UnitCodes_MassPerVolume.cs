/*
 * Holds a single unit member for the class named by the argument at the given index. The
 * constructor fetches that class's information set from the environment, and Kg_Per_m_Cube wraps
 * the set's entry "0" on first read. All and Units yield just that one member.
 */
using System.Collections.Generic;

namespace VALMERIA
{

    using Components.Contract;

    using HMI.Core.Infrastructure.Interfaces;

    using HMI.Core.Infrastructure.ContractGeneration;


	public class COMBOBOX_UnitCodes_MassPerVolume : ContractBase,
        IMeasurementUnitClass
	{
        #region private fields

        private IDictionary<string, IDictionary<string, string>> values;

        #endregion


        #region members

        public MeasurementUnit_Member _Kg_Per_m_Cube = null;

        #endregion


        #region basic properties

        public string Name
        {
            get { return Argument.Value; }
        }

        public IArgument Argument { get; }

        #endregion


        #region constructor

        public COMBOBOX_UnitCodes_MassPerVolume(IArgument[] arguments,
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
        /// Key "0" is the only key this class reads; other entries in the set are not touched here.
        /// </summary>
        public MeasurementUnit_Member Kg_Per_m_Cube { get { return _Kg_Per_m_Cube ?? (_Kg_Per_m_Cube = new MeasurementUnit_Member(values["0"])); } }
        public IEnumerable<IMeasurementUnit> Units { get { return All; } }

        #endregion

        public IEnumerable<MeasurementUnit_Member> All
        {
            get
            {
                // Enumeration calls the getter, so the first iteration of All also creates the
                // member.
                yield return Kg_Per_m_Cube;
            }
        }

    }

}
