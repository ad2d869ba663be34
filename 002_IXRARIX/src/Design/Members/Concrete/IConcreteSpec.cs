using System.Collections.Generic;
using IXRARIX.Data.Shapes;
using IXRARIX.Design.Members.Concrete.Column;
using IXRARIX.Design.Results;

namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// Capacity formulas that can be subclassed to create ACI 318-11 and ACI 319-14 designs.
    /// </summary>
    public interface IConcreteSpec
    {
        /// <param name="section">Section and stress data.</param>
        /// <param name="isPositive">Positive refers to the steel for positive, typically the lower steel AsBot not all beam designs.</param>
        /// <returns>Available moment capacity of a concrete beam per ACI 318-14, section 9.3.2.1</returns>
        SpecCapacity PhiMn( ConcreteBeamSection section, bool isPositive );

        /// <summary>
        /// Table 9.3.1.1 Footnote b, tension fomulae 9.3.3.2, 9.3.3.1 , & 9.3.3.5.
        /// </summary>
        /// <param name="section">Section and stress props.</param>
        /// <param name="bottom">Steel location to consider, designs are in opposite directions.</param>
        /// <returns>Maximum Neutral Axis Depth</returns>
        double CalcD( ConcreteBeamSection section, bool bottom );

        /// <summary>
        /// Simple wrapper for CalcD that selects steel location.
        /// </summary>
        double ShearD( ConcreteBeamSection section, bool bottom );

        /// <summary>
        /// ACI318 9.6.1.2
        /// </summary>
        double? AsRequired( ConcreteBeamSection section, double mu );

        /// <summary>
        /// Minimum of 9.6.1.3 and 9.3.3.1
        /// </summary>
        double AsMax( ConcreteBeamSection section, bool isPositive );

        /// <summary>
        /// Calculate the nominal shear strength from shear.
        /// </summary>
        SpecCapacity PhiVn( ConcreteBeamSection section, double vu, double mu, double fx, double tu, bool highSeismic );

        /// <summary>
        /// Note: when vu and tu are zero this is only calculate from the shear spec set.
        /// Also might retrun NaN when required shear is NaN, since it requires steel area.
        /// </summary>
        SpecCapacity StrengthAvOverS( ConcreteBeamSection section, double vu, double mu, double fx, bool highSeismic );

        /// <summary>
        /// ACI318 9.5.4.3 & 22.7.7 Minimum torsion combined with shear.
        /// Assumed complete for low torsion, just like `PhiVn` does a check for low shear.
        /// </summary>
        CheckUnity PhiTn( ConcreteBeamSection section, double vu, double mu, double fx, double tu, bool highSeismic );

        /// <summary>
        /// ACI318 9.6.4.4
        /// </summary>
        bool AboveTorsionThreshold( ConcreteBeamSection section, double fx, double tu );

        /// <summary>
        /// Check whether steel area is met given the area required.
        /// </summary>
        CheckUnity CheckAsMin( ConcreteBeamSection section, double mu );

        /// <summary>
        /// ACI319-14 18.6.4.3
        /// </summary>
        CheckUnity CheckTransverseMinSteel( ConcreteBeamSection section, double vu, double mu, double fx, double tu, bool isHighSeismic );

        /// <summary>
        /// ACI319-14 18.6.4.4
        /// </summary>
        CheckUnity CheckTransverseSpacing( ConcreteBeamSection section, double vu, double mu, double fx, double tu, bool isHighSeismic );

        /// <summary>
        /// Effective flange width for tee action, from span L and beam spacing.
        /// </summary>
        double CalcEffectiveSlabWidth( ConcreteBeamSection section, double L, double beamSpacing );

        /// <summary>
        /// Compares the weight against the lightweight threshold.
        /// </summary>
        bool IsLightWeight( double concreteWeight );

        /// <summary>
        /// Yields warning text. It may yield none.
        /// </summary>
        IEnumerable<string> DeepBeamWarning( ConcreteBeamSection section, double clearSpan );

        /// <summary>
        /// ACI 318 9.6.3.1
        /// </summary>
        CheckUnity CheckColumnMaxMinSteel(ConcreteColumnShape shape, SpliceType spliceType);
        /// <summary>
        /// Axial compression capacity.
        /// </summary>
        SpecCapacity PhiPn(ConcreteColumnShape shape);

        /// <summary>
        /// ACI 318-14 Table 21.2.2
        /// </summary>
        double PhiAxial(bool isSprial);

        /// <summary>
        /// Axial tension capacity.
        /// </summary>
        SpecCapacity PhiPnTension(ConcreteColumnShape shape);

        /// <summary>
        /// This will determine if moment amplification is needed.
        /// </summary>
        bool CheckForSlenderColumn(ConcreteColumnShape shape, double kl, double m1, double m2, double fx, bool isWeak, bool isSideSway);

        /// <summary>
        /// Pair of interaction diagrams.
        /// </summary>
        InteractionDiagramPair InteractionCapacity(ConcreteColumnShape shape);

        /// <summary>
        /// ACI 318-19 has section 18.7.6 shear rules for columns IN high seismic zones.
        /// For earlier specs, this just returns a blank pass.
        /// For ACI 318-19 if not special seismic condition, it returns a blank pass.
        /// </summary>
        CheckUnity CheckShear(ConcreteColumnShape section, ConcreteColumnCheckProcess.ShearForceSet shear, bool highSeismic);

        /// <summary>
        /// ACI 318-19 has section 18.7.6 shear rules for columns IN high seismic zones.
        /// For earlier specs, this just returns a blank pass.
        /// For ACI 318-19 if not special seismic condition, it returns a blank pass.
        /// </summary>
        CheckUnity CheckBiaxialShear(ConcreteColumnShape section, bool highSeismic,
             ConcreteColumnCheckProcess.ShearForceSet strong, ConcreteColumnCheckProcess.ShearForceSet weak);

        /// <summary>
        /// ACI-318-14 18.7.5.4. ACI-318-19 18.7.5.4
        /// </summary>
        CheckUnity CheckTransverseMinSteel( ConcreteColumnShape section, ConcreteColumnCheckProcess.ShearForceSet shearSet, bool isHighSeismic );

        /// <summary>
        /// ACI 318-14 9.7.6, ACI-318-14 18.7.5.3. ACI-318-19 22.7.6.1
        /// </summary>
        CheckUnity CheckTransverseSpacing( ConcreteColumnShape section, ConcreteColumnCheckProcess.ShearForceSet shearSet, bool isHighSeismic );

        /// <summary>
        /// ACI 318-14 22.4.2.2 & ACI 318-19 22.4.3.2
        /// </summary>
        double PhiPn(double fpc, double aGross, double aSteel, double steelAsFy, 
            ConfinementReinfType transverseType, double minDimension);

        SpecCapacity PhiPnTension(double @as, double fy, double aGross);
    }
}
