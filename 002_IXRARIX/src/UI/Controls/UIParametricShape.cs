using System;
using System.Collections.Generic;
using System.ComponentModel;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.Data.Shapes.Parametric;

namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// A parametric shape in the inspector: its dimensions, in length units, as the kind of shape
    /// has them. Shapes don't change, so each edit makes a new shape (Shape); dimensions that make
    /// no valid shape are refused. The kind can be changed only where the owner allows it.
    /// </summary>
    [DisplayName("Parametric Shape")]
    public class UIParametricShape : UIObject
    {
        #region Fields
        private const string cRectangle = "Rectangle";
        private const string cCircle = "Circle";
        private const string cTee = "Tee";
        private const string cSpandrel = "Spandrel";

        private static readonly IReadOnlyList<string> sKinds = new[] { cRectangle, cCircle, cTee, cSpandrel };

        private readonly bool mAllowKindChange;
        #endregion

        #region Constructors
        public UIParametricShape(BaseParametricShape shape, bool allowKindChange = false)
        {
            Shape = shape;
            mAllowKindChange = allowKindChange;
        }
        #endregion

        #region Properties
        [Browsable(false)]
        public BaseParametricShape Shape { get; private set; }

        [Category("Shape")]
        [DisplayName("Shape Type")]
        [Description("The kind of shape.")]
        [StringComboBox]
        public string Kind
        {
            get { return KindOf(Shape); }
            set
            {
                if (value == Kind)
                {
                    return;
                }
                // The new kind keeps the depth and width; its other dimensions start in proportion.
                double depth = Shape.Depth, width = Shape.Width;
                Shape = Make(value, depth, width, depth / 4, width / 3);
            }
        }

        [Category("Shape")]
        [DisplayName("Section")]
        [Description("The shape's name, from its dimensions.")]
        public string SectionName => Shape.SectionName;

        [Category("Shape")]
        [Description("Overall depth, along y.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double Depth
        {
            get { return Shape.Depth; }
            set { Shape = Make(Kind, value, Width, FlangeThickness, WebThickness); }
        }

        [Category("Shape")]
        [Description("Overall width, along x.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double Width
        {
            get { return Shape.Width; }
            set { Shape = Make(Kind, Depth, value, FlangeThickness, WebThickness); }
        }

        [Category("Shape")]
        [Description("Diameter of the circle.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double Diameter
        {
            get { return Shape.Depth; }
            set { Shape = Make(cCircle, value, value, 0, 0); }
        }

        [Category("Shape")]
        [DisplayName("Flange Thickness")]
        [Description("Thickness of the flange across the top.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double FlangeThickness
        {
            get { return (Shape as TeeShape)?.FlangeThickness ?? (Shape as SpandrelShape)?.FlangeThickness ?? 0; }
            set { Shape = Make(Kind, Depth, Width, value, WebThickness); }
        }

        [Category("Shape")]
        [DisplayName("Web Thickness")]
        [Description("Thickness of the web.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double WebThickness
        {
            get { return (Shape as TeeShape)?.WebThickness ?? (Shape as SpandrelShape)?.WebThickness ?? 0; }
            set { Shape = Make(Kind, Depth, Width, FlangeThickness, value); }
        }
        #endregion

        #region Rules
        /// <summary>
        /// Each kind shows its own dimensions; a kind this editor doesn't know shows only its name.
        /// </summary>
        public override bool Visible(string propertyName, string categoryName)
        {
            string kind = Kind;
            switch (propertyName)
            {
                case nameof(Kind):
                    return mAllowKindChange && kind != null;
                case nameof(Diameter):
                    return kind == cCircle;
                case nameof(Depth):
                case nameof(Width):
                    return kind != null && kind != cCircle;
                case nameof(FlangeThickness):
                case nameof(WebThickness):
                    return kind == cTee || kind == cSpandrel;
                default:
                    return base.Visible(propertyName, categoryName);
            }
        }

        public override IReadOnlyList<string> StringDropDownOptions(string propertyName)
        {
            return propertyName == nameof(Kind) ? sKinds : base.StringDropDownOptions(propertyName);
        }

        private static string KindOf(BaseParametricShape shape)
        {
            switch (shape)
            {
                case RectangleShape _: return cRectangle;
                case CircleShape _: return cCircle;
                case TeeShape _: return cTee;
                case SpandrelShape _: return cSpandrel;
                default: return null;
            }
        }

        /// <summary>
        /// The shape of the kind with the dimensions; dimensions that make no valid shape throw.
        /// </summary>
        private static BaseParametricShape Make(string kind, double depth, double width, double flangeThickness, double webThickness)
        {
            BaseParametricShape shape;
            switch (kind)
            {
                case cRectangle: shape = new RectangleShape(depth, width); break;
                case cCircle: shape = new CircleShape(depth); break;
                case cTee: shape = new TeeShape(depth, width, flangeThickness, webThickness); break;
                case cSpandrel: shape = new SpandrelShape(depth, width, webThickness, flangeThickness); break;
                default: throw new ArgumentException("This shape's dimensions can't be changed.");
            }
            if (!shape.HasValidDimensions)
            {
                throw new ArgumentException("These dimensions make no valid " + kind.ToLowerInvariant() + ": the web must fit the width and the flange the depth.");
            }
            return shape;
        }
        #endregion
    }
}
