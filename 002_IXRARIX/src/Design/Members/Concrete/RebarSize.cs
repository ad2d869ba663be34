/*
 * Lists imperial bar numbers followed by metric M designations. Each member's Description holds
 * the label shown for it.
 */
using System.ComponentModel;

namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// Rebar designation used for design.
    /// </summary>
    public enum RebarSize
    {
        /// <summary>
        /// Values are implicit, so each size's integer follows declaration order, and inserting a
        /// member shifts every later value.
        /// </summary>
        [Description("#3")]
        REBAR_3,
        [Description("#4")]
        REBAR_4,
        [Description("#5")]
        REBAR_5,
        [Description("#6")]
        REBAR_6,
        [Description("#7")]
        REBAR_7,
        [Description("#8")]
        REBAR_8,
        [Description("#9")]
        REBAR_9,
        [Description("#10")]
        REBAR_10,
        [Description("#11")]
        REBAR_11,
        [Description("#14")]
        REBAR_14,
        [Description("#18")]
        REBAR_18,

        /// <summary>
        /// Metric sizes come after all imperial ones, so the enum order is not sorted by bar
        /// diameter.
        /// </summary>
        [Description("10M")]
        REBAR_10M,
        [Description("15M")]
        REBAR_15M,
        [Description("20M")]
        REBAR_20M,
        [Description("25M")]
        REBAR_25M,
        [Description("30M")]
        REBAR_30M,
        [Description("35M")]
        REBAR_35M,
        [Description("45M")]
        REBAR_45M,
        [Description("55M")]
        REBAR_55M,
    }
}
