namespace IXRARIX.Core.Units
{
    /// <summary>
    /// The physical quantity a value stands for. Values are held internally in inches, kips,
    /// ksi and radians (see Unit), and shown in the display unit chosen for each quantity.
    /// </summary>
    public enum ETUnit
    {
        UNITLESS_UNIT,
        LENGTH_SMALL_UNIT,
        LENGTH_LARGE_UNIT,
        AREA_SMALL_UNIT,
        SECTION_MODULUS_UNIT,
        INERTIA_UNIT,
        WARPING_CONSTANT_UNIT,
        FORCE_UNIT,
        MOMENT_UNIT,
        STRESS_UNIT,
        PRESSURE_UNIT,
        ANGLE_UNIT,
        CURVATURE_UNIT,
        BENDING_STIFFNESS_UNIT
    }
}
