/*
 * Builds a copy-reinforcement result for a bar pattern. A subclass supplies the bar locations, and
 * this base makes one reinforcement section from the chosen bar size and pairs the two. Validation
 * rejects an empty set of locations, then returns the first message the project model gives when a
 * bar does not fit. Switching between metric and imperial sizes converts the stored size to the
 * closest size in the other system. The enum list offered for BarSize follows the same flag.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;

#endregion

namespace IXRARIX.ConcreteSection.Management.ViewModels.Model
{
    public abstract class UIBaseCopyReinforcement : UIObject
    {
        /// <summary>
        /// Set directly in the constructor, so no size conversion runs at construction.
        /// </summary>
        private Boolean mMetricSizes;

        protected UIBaseCopyReinforcement(RebarSize initial, bool useMetric)
        {
            BarSize = initial;
            mMetricSizes = useMetric;
        }

        /// <summary>
        /// A non-null message from IsValid is returned instead of a result. Otherwise BarLocations
        /// and MakeReinforcement are computed again for the result.
        /// </summary>
        public Return<ReinforcementCopyResult> GetCopyResult()
        {
            var isValid = IsValid();
            if (isValid != null) return isValid;
            return new ReinforcementCopyResult(BarLocations(), MakeReinforcement());
        }

        public abstract IEnumerable<IPoint3D> BarLocations();

        public virtual string IsValid()
        {
            // The location sequence is enumerated twice, once by Any and once by Select.
            var barLocations = BarLocations();
            var reinf = MakeReinforcement();
            if (!barLocations.Any())
                return "No bar locations were generated.";
            // FirstOrDefault stops at the first non-null fit message, so only that bar's problem
            // is reported.
            var possible = barLocations.Select(p => CS.Controller.Project.Model.CheckBarFit(p, reinf)).FirstOrDefault(e => e != null);

            return possible ?? null;
        }

        /// <summary>
        /// Metric sizes?
        /// </summary>
        [DisplayName("Use Metric Bars?"), Category("Reinforcement"), BooleanText("Yes", "No")]
        [Description("Would you like to select from Metric reinforcement sizes?\r\nLength units are set globally by changing the Project Units.")]
        public Boolean MetricSizes
        {
            get => mMetricSizes;
            set => SetMetricSizes(value);
        }

        private void SetMetricSizes(Boolean useMetric)
        {
            // Assigning the current value does nothing, so BarSize is not converted again.
            if (mMetricSizes == useMetric) return;

            mMetricSizes = useMetric;
            if (mMetricSizes) ToggleRebarSizes(Rebar.ClosestMetricRebar);
            else ToggleRebarSizes(Rebar.ClosestUSRebar);
        }

        [Description("Size of the reinforcing."), DisplayName("Size"), Category("Reinforcement")]
        public RebarSize BarSize { get; set; }

        /// <summary>
        /// Virtual so a subclass can convert its other bar sizes with the same function.
        /// </summary>
        protected virtual void ToggleRebarSizes(Func<RebarSize, RebarSize> convert)
        {
            BarSize = convert(BarSize);
        }

        private ReinforcementSection MakeReinforcement()
        {
            var name = Rebar.RebarSizeName(BarSize);
            // The database shape is looked up by the size's name. A circle of the bar diameter is
            // used when the lookup returns null.
            ISection section = ShapeDatabase.DB.FindShape<DB_Rebar>(name, true, true);
            return new ReinforcementSection(section ?? new CircleShape(Rebar.RebarDiameter(BarSize)));
        }

        /// <summary>
        /// The "BarSize" property gets the metric or imperial map, matching MetricSizes. Other
        /// properties go to the base.
        /// </summary>
        public override IReadOnlyDictionary<String, Enum> EnumConverter(String propertyName) =>
            propertyName == "BarSize" ?
                (MetricSizes ? Rebar.MetricSizeMap : Rebar.ImperialSizeMap) :
                base.EnumConverter(propertyName);
    }
}
