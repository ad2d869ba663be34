/*
 * Lays out bars inside a rectangle, an equal-sided polygon or a circle. Each bar centre sits
 * inward by the cover, the confinement bar diameter when confinement is included, and half the
 * main bar diameter. Rectangles and polygons get a smaller path polygon whose sides are divided
 * into points, with shared corners merged. Circles hand off to a circular copy model centred on
 * the shape. IsValid checks that these offsets fit inside the shape before the base fit check
 * runs. Labels, descriptions, visibility and size maps of properties follow the shape type and the
 * confinement and metric flags.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Design.Members.Concrete;

#endregion

namespace IXRARIX.ConcreteSection.Management.ViewModels.Model
{
    public class UIRegularShapeCopyReinforcement : UIBaseCopyReinforcement
    {
        private readonly Area mShape;

        public UIRegularShapeCopyReinforcement(Area shape, RebarSize initial, bool useMetric) : base(initial, useMetric)
        {
            Debugging.AssertObject(shape, "shape sent to UIRectangleShapeCopyReinforcement");
            mShape = shape;
            // A circle starts with 5 bars in total. Other shapes start with 2 per face, which
            // gives only corner bars.
            BarsPerFace = mShape.Type == Area.AreaType.Circle ? 5 : 2;
            Cover = 1.5;

            // Confinement
            ConsiderConfinement = true;

            // Bars
            ConfinementSize = useMetric ? Rebar.ClosestMetricRebar(RebarSize.REBAR_4) : RebarSize.REBAR_3;
        }

        /// <summary>
        /// The dimension check comes first, so no layout is built when the offsets already exceed
        /// the shape.
        /// </summary>
        public override String IsValid() { return CheckDimensions() ?? base.IsValid(); }

        public override IEnumerable<IPoint3D> BarLocations()
        {
            switch (mShape.Type)
            {
                case Area.AreaType.EqualSidedPolygon:
                    return PolygonBarLocations();
                case Area.AreaType.Rectangle:
                    return RectangleBarLocations();
                case Area.AreaType.Circle:
                    return CircleBarLocations();
                default:
                    // Unknown shape types yield no locations. CheckDimensions rejects them before
                    // this matters in IsValid.
                    return Enumerable.Empty<IPoint3D>();
            }
        }

        #region Reinforcement Information Properties

        [Category("Pattern Information"), IntValueRange(2, false)] public int BarsPerFace { get; set; }

        [Description("The distance from the shape outside face to the edge of the confinement or reinforcing bar."),
         Category("Pattern Information"), DisplayName("Cover"),
         Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        public double Cover { get; set; }

        [Description("Include confinement reinforcement when laying out the reinforcement?"),
         DisplayName("Include?"), Category("Confinement"), BooleanText("Yes", "No")]
        public bool ConsiderConfinement { get; set; }

        [Category("Confinement"), DisplayName("Size"),
         Description("The width of the confinement reinforcement used when considering the bar layout.")]
        public RebarSize ConfinementSize { get; set; }

        private String CheckDimensions()
        {
            // With Cover 1.5, a confinement diameter of 0.375 and a bar diameter of 1.0, the sum
            // is 2.875. A rectangle 5 high fails, since 2.875 >= 2.5.
            var coverConfinmentBarPlus = CoverPlusStirrup() + Rebar.RebarDiameter(BarSize);
            switch (mShape.Type)
            {
                case Area.AreaType.EqualSidedPolygon:
                case Area.AreaType.Circle:

                    // For a polygon the radius compared here is the inscribed radius, which is the
                    // radius the layout actually shrinks from.
                    return coverConfinmentBarPlus >= (mShape.Type == Area.AreaType.EqualSidedPolygon ? InscribedRadius : mShape.Radius) ?
                        "Cover + Confinement + Bar must be less than the shape radius." :
                        null;
                case Area.AreaType.Rectangle:

                    // Height is tested before width, so only the height message appears when both
                    // fail.
                    return coverConfinmentBarPlus >= mShape.Height * 0.5 ?
                           "Cover + Confinement + Bar must be less than half the shape height." :
                       coverConfinmentBarPlus >= mShape.Width * 0.5 ?
                           "Cover + Confinement + Bar must be less than half the shape width." : null;
                default:
                    // Returning a message here keeps unrecognized shapes out of the base fit
                    // check.
                    return "Unrecognized Area Type in Reinforcement Group Dialog";
            }
        }

        private IEnumerable<IPoint3D> RectangleBarLocations()
        {
            // The distance from the outside face to the centre of a main bar.
            var facePoint = CoverPlusStirrup() + Rebar.RebarDiameter(BarSize) * 0.5;
            // The path is (Width - 2·facePoint) by (Height - 2·facePoint), built from the origin
            // and then centred on the shape. A 12 x 20 shape with facePoint 2.5 gives a 7 x 15
            // path.
            var barPath = new Polygon3D(                                                                                                //      0, Height<---tl (0,0) -> (0,height-coverConfPlusBar)
                new Point3D(0, 0),                                                                                                      //         ^         ^   |
                new Point3D(mShape.Width - 2 * facePoint, 0),                                                                           //   bl -> br   |   |
                new Point3D(mShape.Width - 2 * facePoint, mShape.Height - 2 * facePoint),                                               //      0,0-->Width,0     |
                new Point3D(0, mShape.Height - 2 * facePoint));                                                                         //      ^            |
                                                                                                                                        // (0,0)bl-----> (width-coverConfPlusBar,0)
            barPath.MoveCentroidTo(mShape.Centroid);
            return RectanglePolygonBarPoints(barPath);
        }

        /// <summary>
        /// The polygon's distance from centre to a side: the vertex radius times the cosine of half
        /// the central angle of one side.
        /// </summary>
        private double InscribedRadius => mShape.Radius * Math.Cos(Math.PI / mShape.SideCount);

        private IEnumerable<IPoint3D> PolygonBarLocations()
        {
            var facePoint = CoverPlusStirrup() + Rebar.RebarDiameter(BarSize) * 0.5;
            var origCircRadius = InscribedRadius;
            // With an inscribed radius of 10 and facePoint 2, the new radius is 8. The shrink
            // passed is 1 - 8/10 = 0.2.
            var newCircRadius = origCircRadius - facePoint;
            var barPathShrink = 1.0 - newCircRadius/origCircRadius;
            var barPath = mShape.OutsideBoundary.Shrink(barPathShrink);
            return RectanglePolygonBarPoints(barPath);
        }

        private IEnumerable<IPoint3D> RectanglePolygonBarPoints(IPolygon3D barPath)
        {
            // Each side is divided with BarsPerFace - 1 as the count. Neighbouring sides meet at
            // corners, so points within DoubleUtility.Tolerance are merged and each corner bar
            // appears once.
            return barPath.Sides.SelectMany(s => s.DivisionPoints(BarsPerFace - 1, true)).DistinctByLocation(DoubleUtility.Tolerance);
        }

        private IEnumerable<IPoint3D> CircleBarLocations()
        {
            var facePoint = CoverPlusStirrup() + Rebar.RebarDiameter(BarSize) * 0.5;
            // The reference bar lies straight above the centroid along global Y, at Radius -
            // facePoint.
            var verticalAxisRef = mShape.Centroid.WithOffset(mShape.Radius - facePoint, Vector3D.GlobalY);

            // The circular model copies the reference bar about the centroid over a full turn
            // (2π). The copy count is one less than BarsPerFace, matching the "Total bars" label
            // for circles.
            return new UICircularCopyReinforcement(BarSize, MetricSizes)
            {
                X = verticalAxisRef.X,
                Y = verticalAxisRef.Y,
                Info =
                {
                    Copies = BarsPerFace - 1,
                    Angle = 2 * Math.PI,
                    CenterPoint =
                    {
                        Point =
                        {
                            X = mShape.Centroid.X,
                            Y = mShape.Centroid.Y
                        }
                    }
                }
            }.BarLocations();
        }

        #endregion

        private Double CoverPlusStirrup()
        {
            // Only one confinement diameter is added, because this is the offset from a single
            // face.
            return Cover + (ConsiderConfinement ? Rebar.RebarDiameter(ConfinementSize) : 0.0);
        }

        public override IReadOnlyDictionary<String, Enum> EnumConverter(String propertyName)
        {
            // ConfinementSize also follows MetricSizes, so both size lists switch together.
            return propertyName == "ConfinementSize" ? 
                   (MetricSizes ? Rebar.MetricSizeMap : Rebar.ImperialSizeMap) : 
                   base.EnumConverter(propertyName);
        }

        public override String DisplayName(string propertyName)
        {
            // Only BarsPerFace has shape-specific text; other properties fall through to the base.
            if (propertyName != "BarsPerFace") return base.DisplayName(propertyName);

            switch (mShape.Type)
            {
                case Area.AreaType.Rectangle:
                case Area.AreaType.EqualSidedPolygon:
                    return "Bars per face";
                case Area.AreaType.Circle:
                    return "Total bars";
            }
            return base.DisplayName(propertyName);
        }

        public override String Description(string propertyName)
        {
            if (propertyName != "BarsPerFace") return base.Description(propertyName);

            switch (mShape.Type)
            {
                case Area.AreaType.Rectangle:
                case Area.AreaType.EqualSidedPolygon:
                    return "The number of reinforcement bars on each face of the shape.";
                case Area.AreaType.Circle:
                    return "The total number of reinforcement bars located around the shape.";
            }
            return base.Description(propertyName);
        }

        public override Boolean Visible(String propertyName, String categoryName)
        {
            // ConfinementSize is hidden when confinement is not included.
            return propertyName == "ConfinementSize" ? 
                    ConsiderConfinement : 
                    base.Visible(propertyName, categoryName);
        }

        protected override void ToggleRebarSizes(Func<RebarSize, RebarSize> convert)
        {
            // The confinement size is converted here, and the base then converts BarSize with the
            // same function.
            ConfinementSize = convert(ConfinementSize);
            base.ToggleRebarSizes(convert);
        }
    }
}
