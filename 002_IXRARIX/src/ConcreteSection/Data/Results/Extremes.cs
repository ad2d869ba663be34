/*
 * Summarises one result case as ranges over reinforcement forces, stresses and strains and over
 * concrete stresses and strains. The constructor pulls each quantity either from the case's
 * reinforcement results or from every point of every concrete stress–strain entry. Build then
 * collapses each sequence into a labelled ResultRange tagged with its unit. All eleven ranges are
 * computed once, at construction, and exposed read-only.
 */
using IXRARIX.Core;
using Units = IXRARIX.Core.Units;
using IXRARIX.Core.Engineering;
using IXRARIX.Core.Engineering.Results;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Utility.Reporting;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Data.Results {
public class Extremes {

    /// <summary>
    /// There is one range per reported quantity, each set once in the constructor.
    /// </summary>
    readonly ResultRange reinforcementForce, reinforcementMaxStress, reinforcementMinStress, reinforcementAverageStress, reinforcementStress, reinforcementMaxStrain, reinforcementMinStrain, reinforcementAverageStrain, reinforcementStrain, concreteStrain, concreteStress;

    public ResultRange ReinforcementForce => this.reinforcementForce;

    public ResultRange ReinforcementMaxStress => this.reinforcementMaxStress;

    public ResultRange ReinforcementMinStress => this.reinforcementMinStress;

    public ResultRange ReinforcementAverageStress => this.reinforcementAverageStress;

    public ResultRange ReinforcementStress => this.reinforcementStress;

    public ResultRange ReinforcementMaxStrain => this.reinforcementMaxStrain;

    public ResultRange ReinforcementMinStrain => this.reinforcementMinStrain;

    public ResultRange ReinforcementAverageStrain => this.reinforcementAverageStrain;

    public ResultRange ReinforcementStrain => this.reinforcementStrain;

    public ResultRange ConcreteStrain => this.concreteStrain;

    public ResultRange ConcreteStress => this.concreteStress;

    public Extremes( ResultCase rc ) {
        // Force and the max, min and average stress and strain use Select, giving one value per
        // reinforcement result.
        this.reinforcementForce = Build( rc.ReinforcementResults.Select( r => r.AxialForce ), Units.ETUnit.FORCE_UNIT, "Reinforcement Forces" );

        this.reinforcementMaxStress = Build( rc.ReinforcementResults.Select( r => r.MaxStress ), Units.ETUnit.STRESS_UNIT, "Reinforcement Max Stresses" );

        this.reinforcementMinStress = Build( rc.ReinforcementResults.Select( r => r.MinStress ), Units.ETUnit.STRESS_UNIT, "Reinforcement Min Stresses" );

        this.reinforcementAverageStress = Build( rc.ReinforcementResults.Select( r => r.AverageStress ), Units.ETUnit.STRESS_UNIT, "Reinforcement Average Stresses" );

        // Stresses and Strains use SelectMany, which flattens every sample of every reinforcement
        // result into one sequence, so this range spans all samples rather than per-bar summaries.
        this.reinforcementStress = Build( rc.ReinforcementResults.SelectMany( r => r.Stresses ), Units.ETUnit.STRESS_UNIT, "Reinforcement Stresses" );

        this.reinforcementMaxStrain = Build( rc.ReinforcementResults.Select( r => r.MaxStrain ), Units.ETUnit.UNITLESS_UNIT, "Reinforcement Max Strains" );

        this.reinforcementMinStrain = Build( rc.ReinforcementResults.Select( r => r.MinStrain ), Units.ETUnit.UNITLESS_UNIT, "Reinforcement Min Strains" );

        this.reinforcementAverageStrain = Build( rc.ReinforcementResults.Select( r => r.AverageStrain ), Units.ETUnit.UNITLESS_UNIT, "Reinforcement Average Strains" );

        this.reinforcementStrain = Build( rc.ReinforcementResults.SelectMany( r => r.Strains ), Units.ETUnit.UNITLESS_UNIT, "Reinforcement Strains" );

        // Concrete values flatten twice, first over each entry of ConcreteResult.StressStrain and
        // then over that entry's Points. The strain range therefore covers every point in the
        // concrete result.
        this.concreteStrain = Build( rc.ConcreteResult.StressStrain.SelectMany( c => c.Points.Select( p => p.Strain ) ), Units.ETUnit.UNITLESS_UNIT, "Concrete Strains" );

        this.concreteStress = Build( rc.ConcreteResult.StressStrain.SelectMany( c => c.Points.Select( p => p.Stress ) ), Units.ETUnit.STRESS_UNIT, "Concrete Stresses" );
    }

    /// <summary>
    /// ToList materialises the sequence once, so Max and Min do not each re-run the query. For
    /// example, values {-0.002, 0.001, 0.0035} give a range with max 0.0035 and min -0.002, passed
    /// in that order.
    /// </summary>
    static ResultRange Build( IEnumerable<double> _values, Units.ETUnit unit, string label ) {
        var list = _values.ToList();

        // Max and Min throw on an empty sequence. A case with no reinforcement or no concrete
        // points therefore falls back to the single-value constructor with 0.
        if( list.Count > 0 ) {
            return new ResultRange( list.Max(), list.Min(), unit, label );
        }
        else {
            return new ResultRange( 0, unit, label );
        }
    }

}
}
