/*
 * Wraps one concrete stress range and one strain range as a read-only result object for the
 * property grid. Both ranges are taken as given in the constructor and returned unchanged. Their
 * text comes from the ResultRange formatting in UIBaseResult.DisplayValue.
 */
using System.ComponentModel;
using IXRARIX.Core.Engineering.Results;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;

namespace IXRARIX.ConcreteSection.Management.ViewModels.Results
{
    /// <summary>
    /// The DisplayName attribute supplies the heading this object gets when it is shown, for
    /// example when nested under the Concrete category of a case summary.
    /// </summary>
    [DisplayName("Concrete Result")]
    public class UIConcreteResult : UIBaseResult
    {
        // ~ Instance Fields (Pass-through) -----------------------------------

        private readonly ResultRange mStress;

        private readonly ResultRange mStrain;

        // ~ Constructors -----------------------------------------------------

        public UIConcreteResult( ResultRange stresses, ResultRange strains )
        {
            // The caller's ranges are stored as they are, with no check or conversion.
            mStress = stresses;
            mStrain = strains;
        }

        // ~ Properties (Public) (Pass-through) -------------------------------

        [ Description( "The stress range in the concrete." ), Category( "Concrete" ), DisplayName( "Stress" ), Units( ETUnit.STRESS_UNIT, ETUnitRange.ANY_VALUE ) ]
        public ResultRange Stress
        {
            get
            {
                return mStress;
            }
        }

        /// <summary>
        /// Strain is unitless, as the reinforcement strains are.
        /// </summary>
        [ DisplayName( "Strain" ), Category( "Concrete" ), Description( "The strain range in the reinforcement." ), Units( ETUnit.UNITLESS_UNIT, ETUnitRange.ANY_VALUE ) ]
        public ResultRange Strain
        {
            get
            {
                return mStrain;
            }
        }
    }
}
