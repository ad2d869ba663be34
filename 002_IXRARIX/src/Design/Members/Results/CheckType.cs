namespace IXRARIX.Design.Members.Results
{
    /// <summary>
    /// Design and tested checks.  Not your general check items like "Flexure", instead like "Minimum Torsional Stress".
    /// </summary>
    public enum CheckType
    {
        /// <summary>
        /// Individual checks. The order may matter if stored.
        /// </summary>
        StrongDeflection,
        WeakDeflection,
        Combined,
        Axial,
        StrongFlexure,
        WeakFlexure,
        StrongShear,
        WeakShear,
        CompositeBeam,
        Torsion,
        CombinedTorsion,
        SeismicCompact,
        TorsionShear,
        TorsionNormal,
        ShearAngleY,
        ShearAngleX,

        // Concrete
        MinLongSteel,
        /// <summary>
        /// The concrete checks begin at MinLongSteel.
        /// </summary>
        MinTransArea,
        MinTransSpacing,
        MaxSizeConstraint,
        MinSizeConstraint,
        WoodBearing,

        BiaxialShear,
    }
}
