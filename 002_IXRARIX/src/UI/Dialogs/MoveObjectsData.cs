using System;
using System.Collections.Generic;
using System.ComponentModel;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// What the move dialog asks: how to move and, for a move by a distance, how far. The model is
    /// moved by DistanceX and DistanceY; moving the origin by a distance moves the model the other
    /// way.
    /// </summary>
    [DisplayName("Move")]
    public class MoveObjectsData : UIObject
    {
        private static readonly IReadOnlyDictionary<string, Enum> sMoveTypes = new Dictionary<string, Enum>
        {
            { "Move the selected items", StructureObject.MoveMethod.Selected },
            { "Move the entire model", StructureObject.MoveMethod.EntireModel },
            { "Move the origin", StructureObject.MoveMethod.MoveOrigin },
            { "Origin at the geometric center", StructureObject.MoveMethod.EntireModelToGeometricCenter },
            { "Origin at the minimum coordinates", StructureObject.MoveMethod.EntireModelOriginAtMinCoordinate }
        };

        [Category("Move")]
        [DisplayName("Move")]
        [Description("What moves: the selected items, the whole model, or the origin under the model.")]
        public StructureObject.MoveMethod MoveType { get; set; } = StructureObject.MoveMethod.EntireModel;

        [Category("Move")]
        [DisplayName("Distance X")]
        [Description("How far to move along the global X axis.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT)]
        public double X { get; set; }

        [Category("Move")]
        [DisplayName("Distance Y")]
        [Description("How far to move along the global Y axis.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT)]
        public double Y { get; set; }

        /// <summary>
        /// How far the model moves along X.
        /// </summary>
        [Browsable(false)]
        public double DistanceX => MoveType == StructureObject.MoveMethod.MoveOrigin ? -X : X;

        [Browsable(false)]
        public double DistanceY => MoveType == StructureObject.MoveMethod.MoveOrigin ? -Y : Y;

        /// <summary>
        /// The moves to the center or the minimum coordinates need no distance.
        /// </summary>
        private bool ByDistance => MoveType == StructureObject.MoveMethod.Selected || MoveType == StructureObject.MoveMethod.EntireModel ||
                                   MoveType == StructureObject.MoveMethod.MoveOrigin;

        public override bool Visible(string propertyName, string categoryName)
        {
            if (propertyName == nameof(X) || propertyName == nameof(Y))
            {
                return ByDistance;
            }
            return base.Visible(propertyName, categoryName);
        }

        public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
        {
            return propertyName == nameof(MoveType) ? sMoveTypes : base.EnumConverter(propertyName);
        }
    }
}
