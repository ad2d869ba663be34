/*
 * Presents reinforcement results as read-only ResultRange properties for force, stress and strain.
 * One constructor turns a single ReinforcementResult into ranges, each tagged with its unit and
 * the result's name. The other envelopes a list of already built view models property by property,
 * so one object can summarize several selected items. That second form can also hide the Name row
 * through the Visible override, which UIResultCase relies on for its case summary.
 */
using System.ComponentModel;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Engineering.Results;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;
using System.Collections.Generic;

namespace IXRARIX.ConcreteSection.Management.ViewModels.Results
{
    [DisplayName("Reinforcement Result")]
    public class UIReinforcementResult : UIBaseResult
    {
        // ~ Instance Fields (Pass-through) -----------------------------------
        private readonly bool mHideName;

        /// <summary>
        /// Holds either the wrapped result's own name or "envelope"; see the list constructor.
        /// </summary>
        private readonly string mName;

        private readonly ResultRange mForce;

        private readonly ResultRange mMaxStress;

        private readonly ResultRange mMinStress;

        private readonly ResultRange mAverageStress;

        private readonly ResultRange mMaxStrain;

        private readonly ResultRange mMinStrain;

        private readonly ResultRange mAverageStrain;

        // ~ Constructors -----------------------------------------------------
        public UIReinforcementResult( ReinforcementResult result )
        {
            mName = result.Name;
            // Each range pairs the raw result value with its unit and the item's name. The strain
            // ranges use the unitless unit, matching the Units attributes on their properties.
            mForce = new ResultRange( result.AxialForce, ETUnit.FORCE_UNIT, result.Name );
            mMaxStress = new ResultRange( result.MaxStress, ETUnit.STRESS_UNIT, result.Name );
            mMinStress = new ResultRange( result.MinStress, ETUnit.STRESS_UNIT, result.Name );
            mAverageStress = new ResultRange( result.AverageStress, ETUnit.STRESS_UNIT, result.Name );
            mMaxStrain = new ResultRange( result.MaxStrain, ETUnit.UNITLESS_UNIT, result.Name );
            mMinStrain = new ResultRange( result.MinStrain, ETUnit.UNITLESS_UNIT, result.Name );
            mAverageStrain = new ResultRange( result.AverageStrain, ETUnit.UNITLESS_UNIT, result.Name );

            // A view model built from a single result always shows its Name row.
            mHideName = false;
        }

        /// <summary>
        /// Builds a summary of several per-item view models, typically ones made with the
        /// single-result constructor above.
        /// </summary>
        public UIReinforcementResult(IReadOnlyList<UIReinforcementResult> results, bool hideName)
        {
            // The item's own name is kept only when exactly one result is given. For zero or
            // several results the label is "envelope"; for example, three selected items show
            // "envelope".
            mName = results.Count == 1 ? results.First().Name : "envelope";
            // Each field is enveloped separately from the same property of every input. Because of
            // this, the combined max stress and min strain may come from different items.
            mForce = ResultRange.EnvelopeOrEmpty( results.Select( r => r.Force ), ETUnit.FORCE_UNIT );
            mMaxStress = ResultRange.EnvelopeOrEmpty( results.Select( r => r.MaxStress ), ETUnit.STRESS_UNIT );
            mMinStress = ResultRange.EnvelopeOrEmpty( results.Select( r => r.MinStress ), ETUnit.STRESS_UNIT );
            mAverageStress = ResultRange.EnvelopeOrEmpty( results.Select( r => r.AverageStress ), ETUnit.STRESS_UNIT );
            mMaxStrain = ResultRange.EnvelopeOrEmpty( results.Select( r => r.MaxStrain ), ETUnit.UNITLESS_UNIT );
            mMinStrain = ResultRange.EnvelopeOrEmpty( results.Select( r => r.MinStrain ), ETUnit.UNITLESS_UNIT );
            mAverageStrain = ResultRange.EnvelopeOrEmpty( results.Select( r => r.AverageStrain ), ETUnit.UNITLESS_UNIT );

            // hideName only changes Visible; the name is still computed and returned by the Name
            // property.
            mHideName = hideName;
        }


        // ~ Properties (Public) (Pass-through) -------------------------------

        [ DisplayName( "Reinforcement" ), Category( "Selected" ), Description( "The results for the selected items." ) ]
        public string Name
        {
            get
            {
                return mName;
            }
        }

        [ Description( "The forces in the reinforcement." ), DisplayName( "Force" ), Category( "Reinforcement" ), Units( ETUnit.FORCE_UNIT, ETUnitRange.ANY_VALUE ) ]
        public ResultRange Force
        {
            get
            {
                return mForce;
            }
        }

        [ DisplayName( "Max Stress" ), Category( "Reinforcement" ), Description( "The max stress in the reinforcement." ), Units( ETUnit.STRESS_UNIT, ETUnitRange.ANY_VALUE ) ]
        public ResultRange MaxStress
        {
            get
            {
                return mMaxStress;
            }
        }

        [ DisplayName( "Min Stress" ), Description( "The min stress in the reinforcement." ), Category( "Reinforcement" ), Units( ETUnit.STRESS_UNIT, ETUnitRange.ANY_VALUE ) ]
        public ResultRange MinStress
        {
            get
            {
                return mMinStress;
            }
        }

        [ DisplayName( "Average Stress" ), Category( "Reinforcement" ), Description( "The average stress in the reinforcement." ), Units( ETUnit.STRESS_UNIT, ETUnitRange.ANY_VALUE ) ]
        public ResultRange AverageStress
        {
            get
            {
                return mAverageStress;
            }
        }

        [ Description( "The max strain in the reinforcement." ), Category( "Reinforcement" ), DisplayName( "Max Strain" ), Units( ETUnit.UNITLESS_UNIT, ETUnitRange.ANY_VALUE ) ]
        public ResultRange MaxStrain
        {
            get
            {
                return mMaxStrain;
            }
        }

        [ DisplayName( "Min Strain" ), Units( ETUnit.UNITLESS_UNIT, ETUnitRange.ANY_VALUE ), Category( "Reinforcement" ), Description( "The min strain in the reinforcement." ) ]
        public ResultRange MinStrain
        {
            get
            {
                return mMinStrain;
            }
        }

        [ Description( "The average strain in the reinforcement." ), Units( ETUnit.UNITLESS_UNIT, ETUnitRange.ANY_VALUE ), Category( "Reinforcement" ), DisplayName( "Average Strain" ) ]
        public ResultRange AverageStrain
        {
            get
            {
                return mAverageStrain;
            }
        }
        public override bool Visible(string propertyName, string categoryName)
        {
            // The Name row is hidden when this object was built with hideName set to true. All
            // other properties follow UIObject's visibility rules.
            if (propertyName == "Name")
                return !mHideName;

            return base.Visible(propertyName, categoryName);
        }
    }
}
