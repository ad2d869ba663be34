/*
 * Holds an initial concrete modulus and four moments of inertia, one for each neutral-axis
 * direction and compression side, and turns them into a report. The values are fixed at
 * construction. The attributes on each property supply the units, names, categories and
 * descriptions that Report reads through reflection, grouping the browsable properties into
 * subcategories under an "Initial Stiffness" entry.
 */
using System.ComponentModel;
using System.Linq;
using System.Reflection;

using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Utility.Reporting;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;

using static IXRARIX.Core.Utility.ReflectionUtility;

namespace IXRARIX.ConcreteSection.Data.Analysis
{
  public class InitialStiffness
  {
    /// <summary>
    ///   Creates and initializes a new InitialStiffness with given inertia values
    /// </summary>
    public InitialStiffness(double e_initial, double ix_TopComp, double ix_BottomComp, 
                            double iy_RightComp, double iy_LeftComp)
    {
      // All five arguments are doubles stored without checks, so swapping their order (bottom
      // before top, left before right) compiles but mislabels the values.
      E_Initial = e_initial;
      Ix_TopComp = ix_TopComp;
      Ix_BottomComp = ix_BottomComp;
      Iy_RightComp = iy_RightComp;
      Iy_LeftComp = iy_LeftComp;
    }
    
    #region Properties

    /// <summary>
    /// Report picks up the Units, DisplayName, Category and Description attributes on each
    /// property. This value is tagged as a stress, while the four inertias below use the inertia
    /// unit.
    /// </summary>
    [IXRARIX.Core.Utility.Reflection.Units(ETUnit.STRESS_UNIT)]
    [DisplayName("E Initial")]
    [Category("Initial Stiffness")]
    [Description("Secant stiffness of the concrete at low strains. \r\nUsed as the base material for moment of intertia calculations.")]
    public double E_Initial { get; }

    [Description("Moment of inertia of the section when the neutral axis is parallel to the " + 
    "global X axis and the top of the section is in compression.\r\nCalculated at low load " +
    "levels, before steel has yielded and the concrete is behaving nearly linearly.")]
    [IXRARIX.Core.Utility.Reflection.Units(ETUnit.INERTIA_UNIT)]
    [Category("Initial Stiffness")]
    [DisplayName("Ix (Top Comp.)")]
    public double Ix_TopComp { get; }

    /// <summary>
    /// Kept separate from Ix_TopComp because the two can differ when the section or its
    /// reinforcement is not symmetric about the X axis.
    /// </summary>
    [Category("Initial Stiffness")]
    [DisplayName("Ix (Bottom Comp.)")]
    [Description("Moment of inertia of the section when the neutral axis is parallel to the " + 
    "global X axis and the bottom of the section is in compression.\r\nCalculated at low load " +
    "levels, before steel has yielded and the concrete is behaving nearly linearly.")]
    [IXRARIX.Core.Utility.Reflection.Units(ETUnit.INERTIA_UNIT)]
    public double Ix_BottomComp { get; }

    [Description("Moment of inertia of the section when the neutral axis is parallel to the " + 
    "global Y axis and the right of the section is in compression.\r\nCalculated at low load " +
    "levels, before steel has yielded and the concrete is behaving nearly linearly.")]
    [IXRARIX.Core.Utility.Reflection.Units(ETUnit.INERTIA_UNIT)]
    [DisplayName("Iy (Right Comp.)")]
    [Category("Initial Stiffness")]
    public double Iy_RightComp { get; }
    
    [Description("Moment of inertia of the section when the neutral axis is parallel to the " + 
    "global Y axis and the left of the section is in compression.\r\nCalculated at low load " +
    "levels, before steel has yielded and the concrete is behaving nearly linearly.")]
    [IXRARIX.Core.Utility.Reflection.Units(ETUnit.INERTIA_UNIT)]
    [DisplayName("Iy (Left Comp.)")]
    [Category("Initial Stiffness")]
    public double Iy_LeftComp { get; }

    #endregion

    #region Reporting
    
    public ReportCategory Report()
    {
      // Browsable properties are grouped by the key PropertyCategory returns, and each group
      // becomes one child category under the top-level "Initial Stiffness" entry. That entry holds
      // no direct results of its own.
      var cats = BrowsableProperties(typeof(InitialStiffness)).GroupBy(PropertyCategory)
                                                              .Select(ReportCategory);

      return new ReportCategory("Initial Stiffness", cats, Enumerable.Empty<ReportResult>());
    }

    private ReportCategory ReportCategory(IGrouping<string, PropertyInfo> propertySet)
    {
      // Builds one subcategory with no children. Only double-typed properties become
      // DoubleReportResult entries read from this instance, so a property of any other type would
      // be skipped silently.
      return new ReportCategory
                  (
                    propertySet.Key,
                  
                    Enumerable.Empty<ReportCategory>(),
                  
                    propertySet.Where(prop => prop.PropertyType == typeof(double))
                                .Select(prop => new DoubleReportResult(prop, this, true))
                  );
    }

    #endregion
  }
}
