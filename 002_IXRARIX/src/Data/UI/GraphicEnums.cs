#region

using System;
using System.Collections.Generic;
using IXRARIX.Core.Properties;
using IXRARIX.Core.Utility;

#endregion

namespace IXRARIX.Data.UI {
    #region

    #endregion

    /// <summary>
    /// Display helpers for the north axis choice.
    /// </summary>
    public static class GraphicEnums {
        #region Static Fields

        private static readonly Lazy<IReadOnlyList<NorthAxis>> sNorthAxisLazy;

        #endregion

        #region Public Fields

        /// <summary>
        ///     Lists all north axis option in a readonly collection.
        /// </summary>
        public static IReadOnlyList<NorthAxis> NorthAxisDirections;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// The lazy list is forced at once, so NorthAxisDirections is filled before any member of
        /// this class is used.
        /// </summary>
        static GraphicEnums() {
            sNorthAxisLazy = EnumHelpers.BuildLazyCollection<NorthAxis>();
            NorthAxisDirections = sNorthAxisLazy.Value;
        }

        #endregion

        #region Public Methods

        /// <summary>
        ///     Gets the string value associated with the given north axis value.
        /// </summary>
        /// <param name="north">A <see cref="NorthAxis" /> enum value.</param>
        /// <returns>The displayable string associated with the axis value.</returns>
        /// <exception cref="ArgumentOutOfRangeException">Occurs if north isn't one of the defined axis directions.</exception>
        public static string Name( this NorthAxis north ) {
            // Every defined NorthAxis value needs its own case. A value added to the enum without
            // one falls through to the exception below.
            switch ( north ) {
                case NorthAxis.PlusX:
                    return GraphicStrings.PlusX;
                case NorthAxis.MinusX:
                    return GraphicStrings.MinusX;
                case NorthAxis.PlusY:
                    return GraphicStrings.PlusY;
                case NorthAxis.MinusY:
                    return GraphicStrings.MinusY;
                case NorthAxis.PlusZ:
                    return GraphicStrings.PlusZ;
                case NorthAxis.MinusZ:
                    return GraphicStrings.MinusZ;
                default:
                    throw new ArgumentOutOfRangeException( nameof( north ), north, Resources.AddedANewEnumValue );
            }
        }

        #endregion
    }
}
