using System;
using System.Collections.Generic;
using IXRARIX.Core.Utility;

namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// Lists and display text of the concrete design enums.
    /// </summary>
    public static class ConcreteEnums
    {
        private static readonly Lazy<IReadOnlyList<ConfinementReinfType>> mTransverseReinfs = EnumHelpers.BuildLazyCollection<ConfinementReinfType>();
        public static IReadOnlyList<ConfinementReinfType> TransverseReinfs => mTransverseReinfs.Value;

        /// <summary>
        /// Unlisted enum values throw, so every new ConfinementReinfType needs a case here.
        /// </summary>
        public static string Description(this ConfinementReinfType reinf)
        {
            switch (reinf)
            {
                case ConfinementReinfType.Ties: return "Ties";
                case ConfinementReinfType.Spiral: return "Spiral";
                case ConfinementReinfType.Other: return "Other";
                default: throw new IXRARIXException("Added a new ConfinementReinfType?");
            }
        }
    }
}
