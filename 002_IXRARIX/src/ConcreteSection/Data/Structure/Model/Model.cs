/*
 * Keeps a concrete cross-section model: concrete areas (outer boundaries and holes) built on
 * shared vertices, point reinforcement bars, a concrete material and a combined boundary, and
 * offers the edits, checks, copies, DXF transfer and binary persistence performed on them. Every
 * editing method takes a Change that records added, modified and removed objects and carries an
 * ErrorMsg, which most multi-step methods check so they can stop early. The nested AreaModel owns
 * vertices, areas, concrete and the ModelBoundary, and recomputes that boundary through
 * ResetBoundary after successful edits, while ReinforcementModel holds the bars. Quick-add and
 * copy routines compute point positions and then feed them through the same add and modify paths
 * that single edits use.
 */
namespace IXRARIX.ConcreteSection.Data.Structure.Model
{
    using IXRARIX.ConcreteSection.Data.Meshing;
    using IXRARIX.Core.Geometry;
    using IXRARIX.Core.Interfaces;
    using IXRARIX.Core.Utility;
    using IXRARIX.Data;
    using IXRARIX.Data.Management;
    using IXRARIX.Data.Materials;
    using IXRARIX.Data.Preferences;
    using IXRARIX.Data.Shapes;
    using IXRARIX.Data.Shapes.Database;
    using IXRARIX.Data.Shapes.Parametric;
    using IXRARIX.Data.TwoD;
    using IXRARIX.Data.UI;
    using IXRARIX.Design.Members.Concrete;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Windows;
    using System.Windows.Media;
    using System.Windows.Media.Media3D;
    using Point3D = IXRARIX.Core.Geometry.Point3D;
    using Vector3D = IXRARIX.Core.Geometry.Vector3D;

    /// <summary>
    /// A Model owns two stores, mReinforcement and mAreaModel, and hands area and vertex work to
    /// mAreaModel. mAllCollections joins the bar store with the area model's area and vertex
    /// stores, so naming, lookup by type and selection can treat all three the same way.
    /// </summary>
    public class Model : IReadonlyModel
    {
        /// <summary>
        /// Preference holding the name prefix for new areas; AreaCollection.DefaultPrefix returns
        /// its Text.
        /// </summary>
        public static readonly StringPreference DefaultAreaNamePrefix = new StringPreference("Boundary Names", "B");
        /// <summary>
        /// When true, NextReinforcementTemplate copies the section of the last bar and
        /// AreaModel.NextAreaTemplate copies the last area; when false, both start from
        /// default-constructed objects.
        /// </summary>
        public static readonly BoolPreference DefaultPersistantProperties =
           new BoolPreference("Remember Properties", true, BoolPreference.Display.YesNo);

        /// <summary>
        /// Builds both stores from the same criteria, which supplies the nodal tolerance for vertex
        /// matching and the cover settings used by the placement checks.
        /// </summary>
        public Model(IModelCriteria criteria)
        {
            mReinforcement = new ReinforcementModel(criteria);
            // mAreaModel is built from the mCriteria field on the next line, so this assignment
            // must stay ahead of it.
            this.mCriteria = criteria;
            mAreaModel = new AreaModel(mCriteria);
            mMesh = null;

            // The order here sets the order of AllSelectableObjects: bars first, then the area
            // model's collections (areas, then vertices). GetCollection searches this list by
            // DataType.
            var resList = new List<IModelCollection> { mReinforcement };
            resList.AddRange(mAreaModel.AllCollections);
            mAllCollections = resList;
        }

        #region Copy

        /// <summary>
        /// Makes an independent copy by writing this model to a memory stream and reading it back
        /// into a new Model built with the given criteria; project is passed to Read to resolve
        /// references while loading. Because the copy passes through Write and Read, anything those
        /// two skip is not carried by the round trip.
        /// </summary>
        public Model DeepClone(ReadReference project, IModelCriteria criteria)
        {
            Model clone = null;
            using (var mStream = new MemoryStream())
            {
                BinaryWriter streamWriter = new BinaryWriter(mStream);
                Write(streamWriter);
                // The writer leaves the position at the end of the data; rewinding is required or
                // the reader would start past everything written.
                mStream.Seek(0, SeekOrigin.Begin);
                BinaryReader streamReader = new BinaryReader(mStream);

                clone = new Model(criteria);
                clone.Read(streamReader, project);
            }

            // Write does not store the mesh, so the clone receives this model's mMesh reference by
            // assignment instead.
            clone.mMesh = mMesh;
            return clone;
        }

        #endregion

        #region Concrete Material

        public Concrete Concrete => mAreaModel.Concrete;

        /// <summary>
        /// AreaModel returns the material's own IsValid message and keeps the old material when
        /// that message is non-null. Only on success is every area marked modified in the change,
        /// so listeners of the change see all areas as affected by the new concrete.
        /// </summary>
        public void ChangeMaterial(Concrete newMaterial, Change change)
        {
            change.ErrorMsg = mAreaModel.ChangeMaterial(newMaterial);
            if (change.ErrorMsg == null)
                change.ModifyRange(Areas);
        }

        #endregion Concrete Material

        #region Reinforcement

        public IEnumerable<Reinforcement> Reinforcement => mReinforcement;

        /// <summary>
        /// Builds a bar at p from NextReinforcementTemplate, so its section follows the
        /// persistent-properties preference, and overrides the generated name when one is given.
        /// The bar must pass its own IsValid and then the store's Validate against existing bars;
        /// only then is it stored and recorded in the change, otherwise ErrorMsg holds the first
        /// failure and nothing is added.
        /// </summary>
        public void AddReinforcement(IPoint3D p, Change change, string name = null)
        {
            Reinforcement newR = NextReinforcement(p);
            if (name != null)
                newR.Name = name;

            change.ErrorMsg = newR.IsValid();
            if (change.ErrorMsg == null)
            {
                change.ErrorMsg = mReinforcement.Validate(newR);
                if (change.ErrorMsg == null)
                {
                    mReinforcement.Add(newR);
                    change.Add(newR);
                }
            }
        }

        /// <summary>
        /// Adds one bar per point, each with the next generated name and the same shape object. The
        /// loop does not stop on a failure: ErrorMsg is reassigned on every pass, so after the loop
        /// it holds the result for the last point only, and earlier points that failed are simply
        /// not added.
        /// </summary>
        public void AddReinforcement(IEnumerable<IPoint3D> pts, ReinforcementSection shape, Change change)
        {
            foreach (IPoint3D rPt in pts)
            {
                var newR = new Reinforcement(mReinforcement.NextName(), rPt, shape);
                change.ErrorMsg = newR.IsValid();
                if (change.ErrorMsg == null)
                {
                    change.ErrorMsg = mReinforcement.Validate(newR);
                    if (change.ErrorMsg == null)
                    {
                        mReinforcement.Add(newR);
                        change.Add(newR);
                    }
                }
            }
        }

        /// <summary>
        /// Same checks as the single-point overload, but the section is taken from template when it
        /// is non-null (NextReinforcement falls back to NextReinforcementTemplate otherwise) and
        /// the name is always generated. The built bar is returned whether or not it was stored, so
        /// callers must read change.ErrorMsg to know whether it entered the model.
        /// </summary>
        public Reinforcement AddReinforcement(IPoint3D p, Change change, Reinforcement template)
        {
            var newR = NextReinforcement(p, template?.Section);

            change.ErrorMsg = newR.IsValid();
            if (change.ErrorMsg == null)
            {
                change.ErrorMsg = mReinforcement.Validate(newR);
                if (change.ErrorMsg == null)
                {
                    mReinforcement.Add(newR);
                    change.Add(newR);
                }
            }

            return newR;
        }

        /// <summary>
        /// Both ModifyReinforcement overloads pass original and template pairs straight to the
        /// store's Modify, which records the result in change.
        /// </summary>
        public void ModifyReinforcement(Reinforcement original, Reinforcement template, Change change)
        {
            mReinforcement.Modify(original, template, change);
        }

        public void ModifyReinforcement(ModificationSet<Reinforcement> reinforcement, Change change)
        {
            mReinforcement.Modify(reinforcement, change);
        }

        /// <summary>
        /// Swaps the steel of each listed bar while keeping its shape: each bar is copied, given a
        /// new ReinforcementSection made from a clone of its base shape plus material, and paired
        /// with its original. All pairs go to the store in one ModificationSet, so one call covers
        /// every bar.
        /// </summary>
        public void ModifyMaterial(IEnumerable<Reinforcement> reinforcements, Steel material, Change change)
        {
            var fix = new ModificationSet<Reinforcement>();
            foreach (Reinforcement r in reinforcements)
            {
                Reinforcement newR = new Reinforcement(r);
                var newShape = new ReinforcementSection(newR.Section.CloneOfBaseShape(), material);
                newR.Section = newShape;
                fix.Add(new ModificationPair<Reinforcement>(r, newR));
            }

            mReinforcement.Modify(fix, change);
        }

        /// <summary>
        /// Unlike ModifyMaterial, one ReinforcementSection built from newSection is created up
        /// front and assigned to every copy, so all modified bars share the same section object.
        /// </summary>
        public void ModifyReinforcement(IEnumerable<Reinforcement> reinforcements, ISection newSection, Change change)
        {
            var basedOnSection = new ReinforcementSection(newSection);

            var fix = new ModificationSet<Reinforcement>();
            foreach (Reinforcement r in reinforcements)
            {
                Reinforcement newR = new Reinforcement(r);
                newR.Section = basedOnSection;
                fix.Add(new ModificationPair<Reinforcement>(r, newR));
            }

            mReinforcement.Modify(fix, change);
        }

        /// <summary>
        /// Offsets each bar by dx and dy through copies paired with the originals, so the store's
        /// Modify performs the update; MoveModel and RotateModel instead write coordinates onto the
        /// existing objects.
        /// </summary>
        public void MoveReinforcement(IEnumerable<Reinforcement> parts, double dx, double dy, Change change)
        {
            var fix = new ModificationSet<Reinforcement>();

            foreach (Reinforcement r in parts)
            {
                Reinforcement newR = new Reinforcement(r);
                newR.X = r.X + dx;
                newR.Y = r.Y + dy;
                fix.Add(new ModificationPair<Reinforcement>(r, newR));
            }

            mReinforcement.Modify(fix, change);          
        }

        private Reinforcement NextReinforcement(IPoint3D point)
        {
            return NextReinforcement(point, NextReinforcementTemplate);
        }

        /// <summary>
        /// A null section falls back to NextReinforcementTemplate; the name comes from the store's
        /// next generated name.
        /// </summary>
        private Reinforcement NextReinforcement(IPoint3D point, ReinforcementSection section)
        {
            return new Reinforcement(mReinforcement.NextName(), point, section ?? NextReinforcementTemplate);
        }

        /// <summary>
        /// Each read builds a new ReinforcementSection, so callers can edit the result without
        /// touching an existing bar. With persistent properties on and at least one bar it copies
        /// the last bar's section; with the preference off or no bars it returns a default section.
        /// </summary>
        public ReinforcementSection NextReinforcementTemplate
        {
            get
            {
                ReinforcementSection basedOnSection = mReinforcement.LastOrDefault()?.Section;
                if(DefaultPersistantProperties.BoolValue && basedOnSection != null)
                    return new ReinforcementSection(basedOnSection);

                return new ReinforcementSection();
            }
        }

        #endregion

        #region Quick Add

        /// <summary>
        /// Dispatches on the runtime type of result, and the first matching case wins; a result
        /// matching none of the five cases adds nothing and leaves change untouched.
        /// </summary>
        public void QuickAdd(QuickAddResult result, Change change)
        {
            Debugging.AssertObject(result, "result sent to QuickAdd");
            switch (result)
            {
                case QuickAngularShape rcShape:
                    QuickAddRectSpandTee(rcShape, change);
                break;

                case QuickRoundShape rcShape:
                    QuickAddRoundShape(rcShape, change);
                break;

                case QuickWallShape rcShape:
                    QuickAddWallShape(rcShape, change);
                break;

                case QuickEncasedRectangleShape rcShape:
                    QuickAddEncasedRectangleShape(rcShape, change);
                break;

                case QuickEncasedCircleShape rcShape:
                    QuickAddEncasedCircleShape(rcShape, change);
                break;
            }
        }

        /// <summary>
        /// Adds the outline and then each of the bottom, top and side bar sets whose count is
        /// non-zero. Each step runs regardless of an earlier ErrorMsg, and a later step can replace
        /// the message left by an earlier one.
        /// </summary>
        private void QuickAddRectSpandTee(QuickAngularShape rcShape, Change change)
        {
            AddBaseParametricShapeBoundary(rcShape.Shape, change);

            if (rcShape.BottomBars.Count > 0)
                AddBottomReinfSet(rcShape, change);

            if (rcShape.TopBars.Count > 0)
                AddTopReinfSet(rcShape, change);

            if (rcShape.SideBars.Count > 0)
                AddSideReinfSet(rcShape, change);
        }

        /// <summary>
        /// The concrete is a circle of the shape's radius centered on the origin, and the bars sit
        /// on the corners of a regular polygon with BarCount corners and radius RadiusToRebar about
        /// the same origin; a BarCount of zero adds no bars.
        /// </summary>
        private void QuickAddRoundShape(QuickRoundShape rcShape, Change change)
        {
            AddCircleBoundary(Point3D.Origin, rcShape.Shape.Radius, change);

            if (rcShape.BarCount > 0)
            {
                IReadOnlyList<IPoint3D> pts = new Polygon3D(rcShape.RadiusToRebar, rcShape.BarCount,
                    Point3D.Origin).CornerPoints;

                AddReinfSet(pts, rcShape.BarSize, change);
            }
        }

        /// <summary>
        /// Walls are rectangles of Width by Depth centered on the origin, followed by one or two
        /// rows of bars.
        /// </summary>
        private void QuickAddWallShape(QuickWallShape rcShape, Change change)
        {
            mAreaModel.AddRectangleBoundary(Point3D.Origin, rcShape.Shape.Width, rcShape.Shape.Depth, change);

            if (rcShape.SingleLayer)
                AddSingleLayerWallSet(rcShape, change);
            else
                AddDoubleLayerWallSet(rcShape, change);
        }

        /// <summary>
        /// Runs the full angular quick add for the outer shape, then adds one bar at the origin
        /// using EncasedSection.
        /// </summary>
        private void QuickAddEncasedRectangleShape(QuickEncasedRectangleShape rcShape, Change change)
        {
            this.QuickAddRectSpandTee(rcShape.Shape, change);
            this.AddReinforcement(MoreLinq.SequenceOne<IPoint3D>(Point3D.Origin), rcShape.EncasedSection, change);
        }

        /// <summary>
        /// Same pattern as the encased rectangle, with the round quick add building the outer
        /// shape.
        /// </summary>
        private void QuickAddEncasedCircleShape(QuickEncasedCircleShape rcShape, Change change)
        {
            this.QuickAddRoundShape(rcShape.Shape, change);
            this.AddReinforcement(MoreLinq.SequenceOne<IPoint3D>(Point3D.Origin), rcShape.EncasedSection, change);
        }

        #region Area Helpers

        /// <summary>
        /// Plain rectangles become Rectangle-type areas centered on the origin; every other
        /// parametric shape becomes a CustomizedVertexList area built from its outline polygon.
        /// </summary>
        private void AddBaseParametricShapeBoundary(BaseParametricShape shape, Change change)
        {
            switch (shape)
            {
                case RectangleShape rect:
                    mAreaModel.AddRectangleBoundary(Point3D.Origin, shape.Width, shape.Depth, change);
                    break;

                default:
                    mAreaModel.AddParametricBoundary(shape, change);
                    break;
            }
        }

        #endregion

        #region Reinforcement Helpers

        /// <summary>
        /// Places the bottom row on a horizontal line, with coordinates relative to the shape
        /// centroid at the origin and the left edge at -CentroidX. The distance from a face to a
        /// bar center is cover plus stirrup diameter plus half the bar diameter. Example: a 12 by
        /// 20 rectangle (CentroidX 6, CentroidY 10) with side and bottom cover 1.5, stirrup 0.5 and
        /// bar diameter 1.0 gives dSide = dBottom = 2.5, so the row runs from x = -3.5 to 3.5 at y
        /// = -7.5.
        /// </summary>
        private void AddBottomReinfSet(QuickAngularShape rcShape, Change change)
        {
            double xStart = 0;
            double xEnd = 0;
            double y = 0;
            double dSide = rcShape.Cover.Side + rcShape.StirrupDia + 0.5 * rcShape.BottomBarDia;
            double dBottom = rcShape.Cover.Bottom + rcShape.StirrupDia + 0.5 * rcShape.BottomBarDia;

            // The three shape tests are separate ifs; a shape matching none of them leaves the row
            // at x = 0 and y = 0 with both ends equal.
            if (rcShape.Shape is RectangleShape rect)
            {
                xStart = -rect.CentroidX + dSide;
                xEnd = rect.CentroidX - dSide;
                y = -rect.CentroidY + dBottom;
            }

            // For a spandrel the bottom row spans only the web, which begins at the left edge, so
            // the right end is WebThickness measured from that edge.
            if (rcShape.Shape is SpandrelShape spn)
            {
                xStart = -spn.CentroidX + dSide;
                xEnd = spn.WebThickness - spn.CentroidX - dSide;
                y = -spn.CentroidY + dBottom;
            }

            // A tee's web is centered on x = 0, so the row spans half the web thickness on either
            // side, less the side clearance.
            if (rcShape.Shape is TeeShape tee)
            {
                xStart = -0.5 * tee.WebThickness + dSide;
                xEnd = 0.5 * tee.WebThickness - dSide;
                y = -tee.CentroidY + dBottom;
            }

            var l = new Line3D(new Point3D(xStart, y), new Point3D(xEnd, y));

            IEnumerable<IPoint3D> pts;
            // For Count bars the line is cut into Count - 1 spans with the end points included,
            // putting the first and last bars at xStart and xEnd; in the example above, 4 bars sit
            // at -3.5, -1.17, 1.17 and 3.5. A single bar goes to the midpoint instead.
            if (rcShape.BottomBars.Count != 1)
                pts = l.DivisionPoints(rcShape.BottomBars.Count - 1, true);
            else
                pts = MoreLinq.SequenceOne(l.MidPoint());

            AddReinfSet(pts, rcShape.BottomBars.Size, change);
        }

        /// <summary>
        /// The top row spans the full width, which for a tee is the flange, from -CentroidX + dSide
        /// to Width - CentroidX - dSide, at the top face Depth - CentroidY lowered by the top
        /// clearance. With the rectangle above and top cover 1.5, y = 20 - 10 - 2.5 = 7.5.
        /// </summary>
        private void AddTopReinfSet(QuickAngularShape rcShape, Change change)
        {
            double dSide = rcShape.Cover.Side + rcShape.StirrupDia + 0.5 * rcShape.TopBarDia;
            double dTop = rcShape.Cover.Top + rcShape.StirrupDia + 0.5 * rcShape.TopBarDia;
            double xStart = -rcShape.Shape.CentroidX + dSide;
            double xEnd = rcShape.Shape.Width - rcShape.Shape.CentroidX - dSide;
            double y = rcShape.Shape.Depth - rcShape.Shape.CentroidY - dTop;

            var l = new Line3D(new Point3D(xStart, y), new Point3D(xEnd, y));

            IEnumerable<IPoint3D> pts;
            if (rcShape.TopBars.Count != 1)
                pts = l.DivisionPoints(rcShape.TopBars.Count - 1, true);
            else
                pts = MoreLinq.SequenceOne(l.MidPoint());

            AddReinfSet(pts, rcShape.TopBars.Size, change);
        }

        /// <summary>
        /// Adds one vertical column of bars on each side, between the top and bottom rows. Each
        /// column is cut into Count + 1 spans with the end points left out, so it holds Count bars
        /// and the set totals 2 × Count; a single side bar per side goes to each column's midpoint.
        /// </summary>
        private void AddSideReinfSet(QuickAngularShape rcShape, Change change)
        {
            bool hasTop = rcShape.TopBars.Count > 0;
            bool hasBottom = rcShape.BottomBars.Count > 0;
            // When one horizontal row is absent, the other row's bar diameter sets that clearance,
            // and with neither row the half-diameter term is zero.
            double topBarDia = hasTop ? rcShape.TopBarDia : hasBottom ? rcShape.BottomBarDia : 0;
            double bottomBarDia = hasBottom ? rcShape.BottomBarDia : hasTop ? rcShape.TopBarDia : 0;

            double dSide = rcShape.Cover.Side + rcShape.StirrupDia + 0.5 * rcShape.SideBarDia;
            double dTop = rcShape.Cover.Top + rcShape.StirrupDia + 0.5 * topBarDia;
            double dBottom = rcShape.Cover.Bottom + rcShape.StirrupDia + 0.5 * bottomBarDia;

            double xStart = 0;
            double xEnd = 0;
            double yTop = 0;
            double yBottom = 0;

            if (rcShape.Shape is RectangleShape rect)
            {
                xStart = -rect.CentroidX + dSide;
                xEnd = rect.CentroidX - dSide;
                yTop = rect.CentroidY - dTop;
                yBottom = -rect.CentroidY + dBottom;
            }

            if (rcShape.Shape is SpandrelShape spn)
            {
                xStart = -spn.CentroidX + dSide;
                xEnd = -spn.CentroidX + spn.WebThickness - dSide;
                yTop = spn.Depth - spn.CentroidY - dTop;
                yBottom = -spn.CentroidY + dBottom;
            }

            if (rcShape.Shape is TeeShape tee)
            {
                xStart = -0.5 * tee.WebThickness + dSide;
                xEnd = 0.5 * tee.WebThickness - dSide;
                yTop = tee.Depth - tee.CentroidY - dTop;
                yBottom = -tee.CentroidY + dBottom;
            }


            var leftLine = new Line3D(new Point3D(xStart, yBottom), new Point3D(xStart, yTop));
            var rightLine = new Line3D(new Point3D(xEnd, yBottom), new Point3D(xEnd, yTop));

            IEnumerable<IPoint3D> pts;
            // Example: with columns running from y = -7.5 to 7.5 and Count = 2, each column gets
            // three spans of 5 and bars at y = -2.5 and 2.5, four bars in all.
            if (rcShape.SideBars.Count != 1)
                pts = leftLine.DivisionPoints(rcShape.SideBars.Count + 1, false).Concat(
                    rightLine.DivisionPoints(rcShape.SideBars.Count + 1, false));
            else
                pts = new Point3D[] {leftLine.MidPoint(), rightLine.MidPoint()}.Enumerate();

            AddReinfSet(pts, rcShape.SideBars.Size, change);
        }

        /// <summary>
        /// One row of wall bars, either on the mid-depth line (CenterMat) or at CentroidY less
        /// cover and half a bar, which is the setback from the top face when the centroid sits at
        /// mid-depth. The row's ends stay EndDistance plus half a bar from each short side, and
        /// WallPoints spaces the bars.
        /// </summary>
        private void AddSingleLayerWallSet(QuickWallShape rcShape, Change change)
        {
            double dSide = rcShape.EndDistance + 0.5 * rcShape.BarDia;
            double yPos = rcShape.CenterMat ? 0 : rcShape.Shape.CentroidY - rcShape.Cover - 0.5 * rcShape.BarDia;

            double xStart = -rcShape.Shape.CentroidX + dSide;
            double xEnd = rcShape.Shape.CentroidX - dSide;

            IEnumerable<IPoint3D> pts = WallPoints(xStart, xEnd, yPos, rcShape.BarSpacing);

            AddReinfSet(pts, rcShape.BarSize, change);
        }

        /// <summary>
        /// Two rows with the same spacing and x range, one set back from the top face and one from
        /// the bottom face, each by cover plus half a bar; all points go to the store in one call.
        /// </summary>
        private void AddDoubleLayerWallSet(QuickWallShape rcShape, Change change)
        {
            double dSide = rcShape.EndDistance + 0.5 * rcShape.BarDia;
            double dDepth = rcShape.Cover + 0.5 * rcShape.BarDia;

            double xStart = -rcShape.Shape.CentroidX + dSide;
            double xEnd = rcShape.Shape.CentroidX - dSide;
            double yTop = rcShape.Shape.Depth - rcShape.Shape.CentroidY - dDepth;
            double yBottom = -rcShape.Shape.CentroidY + dDepth;

            IEnumerable<IPoint3D> pts = WallPoints(xStart, xEnd, yTop, rcShape.BarSpacing).Concat(
                WallPoints(xStart, xEnd, yBottom, rcShape.BarSpacing));

            AddReinfSet(pts, rcShape.BarSize, change);
        }

        /// <summary>
        /// Turns a spacing into ratios along the row from 0 to 1 with step spacing / length, then
        /// adjusts the tail so the last gap is not left short. Example: length 10 and spacing 3
        /// give step 0.3; if the range ends 0.6, 0.9, 1.0, the 0.9 moves to (1.0 + 0.6) / 2 = 0.8,
        /// so the last two gaps are 0.2 each. A repeated final ratio is dropped instead, and with
        /// two ratios or fewer nothing changes.
        /// </summary>
        private static IEnumerable<IPoint3D> WallPoints(double xStart, double xEnd, double y, double spacing)
        {
            Line3D l = new Line3D(new Point3D(xStart, y), new Point3D(xEnd, y));

            var divisions = MoreLinq.InclusiveRange_Step(0d, 1d, spacing / l.Length).ToList();
            int numDivisions = divisions.Count;
            if (numDivisions > 2)
            {
                //last two items need to be the same or one needs to be the end first
                if (DoubleUtility.Equals(divisions[numDivisions - 1], divisions[numDivisions - 2]))
                    divisions.RemoveAt(numDivisions - 2);
                else
                    divisions[numDivisions - 2] = (divisions[numDivisions - 1] + divisions[numDivisions - 3]) / 2;
            }                

            // Select is deferred, so the ratios become points only when the caller enumerates the
            // result; l and divisions are captured by the lambda.
            return divisions.Select(r => l.PointAtRatio(r));
        }

        /// <summary>
        /// Looks up the database path for the size, then the database shape, and wraps the shape in
        /// one ReinforcementSection shared by every point. A size missing from the table, or a path
        /// the database does not resolve, sets the same error message and adds no bars.
        /// </summary>
        private void AddReinfSet(IEnumerable<IPoint3D> pts, RebarSize size, Change change)
        {
            string rebarPath = mRebarPathMap.Value.ContainsKey(size) ? mRebarPathMap.Value[size] : null;

            if (string.IsNullOrEmpty(rebarPath))
            {
                change.ErrorMsg = "Unable to map RebarSize to Database shape.";
                return;
            }

            DB_Base shape = ShapeDatabase.DB.FindShapeByPath(rebarPath, false);
            if (shape == null)
            {
                change.ErrorMsg = "Unable to map RebarSize to Database shape.";
                return;
            }

            var reinfShape = new ReinforcementSection(shape);

            AddReinforcement(pts, reinfShape, change);
        }

        /// <summary>
        /// Built once, on first use, by Lazy; imperial sizes map under one database folder and
        /// metric sizes under another. Any RebarSize absent from this table makes AddReinfSet
        /// report an error.
        /// </summary>
        private static readonly Lazy<Dictionary<RebarSize, string>> mRebarPathMap = new Lazy<Dictionary<RebarSize, string>>(() => 
            {
                const string imperialPath = "IXRARIX\\Rebar\\English\\";
                const string metricPath = "IXRARIX\\Rebar\\Metric\\";
                return new Dictionary<RebarSize, string>()
                {
                    {RebarSize.REBAR_3, imperialPath + "#3"},
                    {RebarSize.REBAR_4, imperialPath + "#4"},
                    {RebarSize.REBAR_5, imperialPath + "#5"},
                    {RebarSize.REBAR_6, imperialPath + "#6"},
                    {RebarSize.REBAR_7, imperialPath + "#7"},
                    {RebarSize.REBAR_8, imperialPath + "#8"},
                    {RebarSize.REBAR_9, imperialPath + "#9"},
                    {RebarSize.REBAR_10, imperialPath + "#10"},
                    {RebarSize.REBAR_11, imperialPath + "#11"},
                    {RebarSize.REBAR_14, imperialPath + "#14"},
                    {RebarSize.REBAR_18, imperialPath + "#18"},

                    {RebarSize.REBAR_10M, metricPath + "10M"},
                    {RebarSize.REBAR_15M, metricPath + "15M"},
                    {RebarSize.REBAR_20M, metricPath + "20M"},
                    {RebarSize.REBAR_25M, metricPath + "25M"},
                    {RebarSize.REBAR_30M, metricPath + "30M"},
                    {RebarSize.REBAR_35M, metricPath + "35M"},
                    {RebarSize.REBAR_45M, metricPath + "45M"},
                    {RebarSize.REBAR_55M, metricPath + "55M"}
                };
            });

        #endregion

        #endregion Quick Add

        #region Slab

        /// <summary>
        /// No plates exist in this model; the sequence is always empty.
        /// </summary>
        public IEnumerable<RebarTriangle> Plates => Enumerable.Empty<RebarTriangle>();

        /// <summary>
        /// An empty name tells AreaModel.AddArea to take the next generated area name.
        /// </summary>
        internal void AddArea(IEnumerable<IPoint3D> nodes, Change change)
        {
            mAreaModel.AddArea(nodes, "", change);
        }

        internal void AddArea(IEnumerable<IPoint3D> nodes, Area template, Change change)
        {
            mAreaModel.AddArea(nodes, template, change);
        }

        internal void AddArea(IPoint3D center, IEnumerable<IPoint3D> nodes, Area.AreaType type, Change change)
        {
            mAreaModel.AddArea(center, nodes, type, change);
        }

        internal void AddArea(Area area, string suggestedName, Change change)
        {
            mAreaModel.AddArea(area, suggestedName, change);
        }

        internal void ModifyArea(Area original, Area template, Change change)
        {
            mAreaModel.ModifyArea(original, template, change);
        }

        internal void ModifyAreas(ModificationSet<Area> areas, Change change)
        {
            mAreaModel.ModifyAreas(areas, change);
        }

        /// <summary>
        /// Delegates to Merger with the nodal tolerance; its callbacks reuse or create vertices,
        /// and each hole polygon it reports is passed to AddArea under a generated name and then
        /// through Map to set IsHole.
        /// </summary>
        public void MergeAreas(Change change)
        {
            mAreaModel.MergeAreas(change);
        }

        internal void MoveArea(Area original, IPoint3D move, Change change)
        {
            mAreaModel.MoveArea(original, move, change);
        }

        internal void ModifyVertices(ModificationSet<Vertex> verts, Change change)
        {
            mAreaModel.ModifyVertices(verts, change);
        }

        public IReadOnlyList<Area> Areas => mAreaModel.Areas;

        public IEnumerable<Vertex> Vertices => mAreaModel.Vertices;

        /// <summary>
        /// Splits the edge between v1 and v2 by adding a vertex at their midpoint and inserting it
        /// into every area that uses both vertices and whose outside boundary passes through that
        /// midpoint. Example: v1 at (0, 0) and v2 at (10, 0) give a new vertex at (5, 0).
        /// </summary>
        public void InsertVertex(Vertex v1, Vertex v2, Change change)
        {
            //get and save related parameters
            Vertex newVert = null;
            Point3D pt = new Point3D((v1.X + v2.X) / 2, (v1.Y + v2.Y) / 2);

            //create a vertex at the current point
            IEnumerable<Area> areas = Areas.Where(a => a.UsesVertex(v1) && a.UsesVertex(v2) && a.OutsideBoundary.IsPointOnBoundary(pt, null));
            // The areas query above is deferred, so it runs in the loop below, after the new
            // vertex has been added. If AddVertex sets an error, nothing else is changed.
            mAreaModel.AddVertex(pt.X, pt.Y, pt.Z, change);
            if (change.ErrorMsg != null)
                return;

            // The new vertex is found again by position, accepting a squared distance under 0.001,
            // because AddVertex does not return it.
            newVert = mAreaModel.Vertices.FirstOrDefault(v => v.DistanceSquaredTo(pt) < 0.001);
            if (newVert == null)
            {
                change.ErrorMsg = "Could not create the vertex";
                return;
            }

            //add the vertex between the vertices
            foreach (Area area in areas)
            {
                // Each area is changed through a copy used as template, so the update goes through
                // AreaModel.ModifyArea and is recorded in change.
                Area templateArea = new Area(area);

                List<Vertex> vs = new List<Vertex>();

                // Copies the vertex ring and, after any position holding v1 or v2 whose successor
                // (wrapping to the first) is the other one, inserts the new vertex. Example: ring
                // A, B, C, D with v1 = B and v2 = C gives A, B, N, C, D; with v1 = D and v2 = A
                // the wrap gives A, B, C, D, N.
                for (int i = 0; i < area.Vertices.Count(); i ++)
                {
                    vs.Add(area.Vertices.ElementAt(i));
                    var j = i + 1;
                    if (j >= area.Vertices.Count()) j = 0;

                    if (area.Vertices.ElementAt(i) == v1 || area.Vertices.ElementAt(i) == v2)
                    {
                        if (area.Vertices.ElementAt(j) == v1 || area.Vertices.ElementAt(j) == v2)
                            vs.Add(newVert);
                    }
                }

                templateArea.ModifyOutsideBoundary(vs, area.Type != Area.AreaType.CustomizedVertexList);

               //modify area
                mAreaModel.ModifyArea(area, templateArea, change);
                if (change.ErrorMsg != null)
                    return;
            }
        }

        public Area NextAreaTemplate => mAreaModel.NextAreaTemplate;

        public bool HasConcreteBoundaryAt(double x, double y) => ConcreteBoundaryAt(x, y) != null;

        /// <summary>
        /// A point counts as inside concrete when it hits a non-hole area and no hole;
        /// ConcreteBoundariesAt returns an empty list whenever any hit area is a hole, so a point
        /// in a hole has no concrete boundary even though it also lies in the outer area.
        /// </summary>
        public Area ConcreteBoundaryAt(double x, double y) => 
            ConcreteBoundariesAt(x, y).FirstOrDefault(b => !b.IsHole);

        /// <summary>
        /// The Where is deferred, so HitTest runs once for the Any check and again whenever the
        /// caller enumerates the result.
        /// </summary>
        public IEnumerable<Area> ConcreteBoundariesAt(double x, double y)
        {
            IEnumerable<Area> boundaries = Areas.Where(a => a.HitTest(new Point3D(x, y)) == ETAreaHit.AREA_HIT);
            if (boundaries.Any(a => a.IsHole))
                return new List<Area>();

            return boundaries;
        }

        #region Shape Generation

        public void AddRectangleBoundary(IPoint3D center, double width, double height, Change change)
        {
            mAreaModel.AddRectangleBoundary(center, width, height, change);
        }

        public void AddCircleBoundary(IPoint3D center, double radius, Change change)
        {
            mAreaModel.AddCircleBoundary(center, radius, change);
        }

        public void AddEqualSidePolygonBoundary(IPoint3D center, double radius, int sides, double angle, Change change)
        {
            mAreaModel.AddEqualSidePolygonBoundary(center, radius, sides, angle, change);
        }

        #endregion

        /// <summary>
        /// The combined boundary of all areas, rebuilt by ResetBoundary; the placement checks and
        /// problem reports read it.
        /// </summary>
        public ModelBoundary Boundary => mAreaModel.OverallBoundary;

        public void ResetBoundary()
        {
            mAreaModel.ResetBoundary();
        }

        #endregion

        #region All Model

        /// <summary>
        /// Returns a new list on each call, flattening every collection's SelectableChildren in
        /// mAllCollections order.
        /// </summary>
        public IEnumerable<StructureObject> AllSelectableObjects
        {
            get
            {
                var all = new List<StructureObject>();
                all.AddRange(mAllCollections.SelectMany(c => c.SelectableChildren));

                return all;
            }
        }

        /// <summary>
        /// Moves points in place rather than through Modify pairs: each vertex and bar has ID
        /// checking suspended while X and Y change, then the object is recorded as modified. For
        /// the two whole-model methods the x and y arguments are replaced by an offset from the
        /// vertex extents, which ignore bars; example: vertices spanning x 2 to 10 and y 0 to 4
        /// give a geometric centroid (6, 2), so every point moves by (-6, -2). Only the Selected
        /// method limits the points to the selection.
        /// </summary>
        public void MoveModel(double x, double y, StructureObject.MoveMethod method, Change change)
        {
            GetMoveablePoints(method == StructureObject.MoveMethod.Selected,
               out List<Vertex> vertices, out List<Reinforcement> reinforcement);

            double dx = x;
            double dy = y;

            // The offset is computed before any point moves, so every point shifts by the same
            // amount.
            if (method == StructureObject.MoveMethod.EntireModelToGeometricCenter)
            {
                dx = -GeometricCentroid.X;
                dy = -GeometricCentroid.Y;
            }
            else if (method == StructureObject.MoveMethod.EntireModelOriginAtMinCoordinate)
            {
                dx = -MinimumCoordinates.X;
                dy = -MinimumCoordinates.Y;
            }

            foreach (Vertex v in vertices)
            {
                //make sure we can make this change
                v.PrivateProjectSuppressIDCheck(true);
                v.X += dx;
                v.Y += dy;

                //restore proper ID checking in case there is an immediate abort
                v.PrivateProjectSuppressIDCheck(false);
                change.Modify(v);
            }
            foreach (Reinforcement r in reinforcement)
            {
                //make sure we can make this change
                r.PrivateProjectSuppressIDCheck(true);
                r.X += dx;
                r.Y += dy;

                //restore proper ID checking in case there is an immediate abort
                r.PrivateProjectSuppressIDCheck(false);
                change.Modify(r);
            }

            // Vertices were changed directly here, so each area rebuilds its boundary from them
            // and the overall boundary is recomputed afterwards.
            foreach (Area a in Areas)
            {
                a.SetupBoundary();
            }

            ResetBoundary();
        }

        /// <summary>
        /// Drags a grid line to toPoint: a Y-direction line moves in X and any other line moves in
        /// Y, and vertices and bars lying on the line (by DoubleUtility.Equals) follow it. Vertices
        /// move first through ModifyVertices, which also moves any non-customized area using them;
        /// bars then move only if their new spot is on the concrete boundary. Last, the grid line's
        /// own end points shift.
        /// </summary>
        public void MoveGridLine(ColumnLineXY gridLine, IPoint3D toPoint, Change change)
        {
            List<Reinforcement> affectedReinfs = new List<Reinforcement>();

            double dx = 0;
            double dy = 0;

            if (gridLine.Direction == ColumnLineXY.ETGridLineXYDir.Y)
                dx = toPoint.X - gridLine.X;
            else
                dy = toPoint.Y - gridLine.Y;

            // A zero shift returns without touching anything.
            if (DoubleUtility.IsZero(dx)
                && DoubleUtility.IsZero(dy))
                return;

            foreach (Reinforcement reinf in Reinforcement)
            {
                if (gridLine.Direction == ColumnLineXY.ETGridLineXYDir.Y)
                {
                    if (DoubleUtility.Equals(reinf.X, gridLine.X))
                        affectedReinfs.Add(reinf);
                }
                else
                {
                    if (DoubleUtility.Equals(reinf.Y, gridLine.Y))
                        affectedReinfs.Add(reinf);
                }
            }

            var vertexFixup = new ModificationSet<Vertex>();
            foreach (Vertex v in Vertices)
            {
                if (gridLine.Direction == ColumnLineXY.ETGridLineXYDir.Y)
                {
                    if (DoubleUtility.Equals(v.X, gridLine.X))
                    {
                        Vertex newVert = new Vertex(v);
                        newVert.X += dx;
                        newVert.Y += dy;
                        vertexFixup.Add(new ModificationPair<Vertex>(v, newVert));
                    }
                }
                else
                {
                    if (DoubleUtility.Equals(v.Y, gridLine.Y))
                    {
                        Vertex newVert = new Vertex(v);
                        newVert.X += dx;
                        newVert.Y += dy;
                        vertexFixup.Add(new ModificationPair<Vertex>(v, newVert));
                    }
                }
            }

            if (vertexFixup.Count() > 0)
                mAreaModel.ModifyVertices(vertexFixup, change);
            if (change.ErrorMsg != null)
                return;

            foreach (Reinforcement r in affectedReinfs)
            {
                // The vertices have already moved and ModifyVertices recomputes the boundary on
                // success, so this test runs against the updated geometry. A bar that would leave
                // the boundary stops the whole move with an error, after the vertices and any
                // earlier bars have already been changed.
                if (Boundary.IsPointOnConcreteBoundary(new Point3D(r.X + dx, r.Y + dy, 0), true))
                {
                    var newReinf = new Reinforcement(r);
                    newReinf.X += dx;
                    newReinf.Y += dy;
                    ModifyReinforcement(r, newReinf, change);
                    if (change.ErrorMsg != null)
                        return;

                    continue;
                }

                change.ErrorMsg = "Can not move point support off boundary";
                return;
            }

            // Only reached when every affected bar moved; an error leaves the grid line where it
            // was.
            gridLine.StartPos = new Point3D(gridLine.StartPos.X + dx, gridLine.StartPos.Y + dy);
            gridLine.EndPos = new Point3D(gridLine.EndPos.X + dx, gridLine.EndPos.Y + dy);
        }

        /// <summary>
        /// Rotates by angle radians about a Z axis through aboutPoint. Bars and the selected or all
        /// vertices are transformed in place; non-customized areas using a moving vertex are first
        /// resubmitted as unchanged clones through ModifyAreas, and vertices that step records as
        /// modified or removed are left out of the later in-place rotation. Every area then runs
        /// FixupAfterRotation, the boundary is rebuilt, and ValidateMove sets the final ErrorMsg.
        /// </summary>
        public void RotateModel(IPoint3D aboutPoint, double angle, bool onlySelection, Change change)
        {
            IVector3D axis = Vector3D.GlobalZ;

            Debugging.AssertCondition(axis.X == 0 && axis.Y == 0 && axis.Z != 0,
                "Only Z axis rotation allowed");
            if (axis.X != 0 || axis.Y != 0 || axis.Z == 0)
            {
                change.ErrorMsg = "Can only rotate about Z axis";
                return;
            }

            // The group applies its children in order: shift aboutPoint to the origin, rotate,
            // shift back. Example: rotating (2, 0) by π/2 about (1, 0) gives (1, 0), then (0, 1),
            // then (1, 1).
            var t3 = new TranslateTransform3D(aboutPoint.X, aboutPoint.Y, aboutPoint.Z);
            var t3Rev = new TranslateTransform3D(-aboutPoint.X, -aboutPoint.Y, -aboutPoint.Z); 
            // AxisAngleRotation3D takes degrees, hence angle * 180 / π; π/2 becomes 90.
            var quat = new AxisAngleRotation3D(new System.Windows.Media.Media3D.Vector3D(axis.X, axis.Y, axis.Z),
                (angle * 180 / Math.PI));

            var transforms = new Transform3DGroup();
            transforms.Children.Add(t3Rev);
            transforms.Children.Add(new RotateTransform3D(quat));
            transforms.Children.Add(t3);


            GetMoveablePoints(onlySelection, out List<Vertex> vertices, out List<Reinforcement> reinforcement);

            //do reinforcement points
            foreach (Reinforcement r in reinforcement)
            {
                var p = new System.Windows.Media.Media3D.Point3D(r.X, r.Y, 0);
                p = transforms.Transform(p);

                //make sure we can make this change
                r.PrivateProjectSuppressIDCheck(true);
                r.X = p.X;
                r.Y = p.Y;

                //restore proper ID checking in case there is an immediate abort
                r.PrivateProjectSuppressIDCheck(false);
                change.Modify(r);
            }

            //create the modification list for areas.
            var areaFixup = new ModificationSet<Area>();
            // One clone per area is enough, because the inner loop breaks at the first moving
            // vertex the area uses. CustomizedVertexList areas are not resubmitted; their vertices
            // rotate directly below.
            foreach (Area a in Areas)
            {
                foreach (Vertex v in vertices)
                {
                    if (a.Type != Area.AreaType.CustomizedVertexList && a.UsesVertex(v))
                    {
                        Area clone = new Area(a);
                        var mod = new ModificationPair<Area>(a, clone);
                        areaFixup.Add(mod);

                        if (change.ErrorMsg != null)
                            return;

                        break;
                    }
                }
            }

            //if they need updating, we still want to do that first
            if (areaFixup.Count() > 0)
                ModifyAreas(areaFixup, change);
            if (change.ErrorMsg != null)
                return;

            //any user defined areas might have vertices include that still need to be moved
            foreach (BaseData mt in change.Modified)
            {
                // Removing these keeps the loop below from rotating a vertex the area step already
                // handled, or touching one it removed.
                if (mt is Vertex && vertices.Contains((Vertex)mt))
                    vertices.Remove((Vertex)mt);
            }
            foreach (BaseData mt in change.Removed)
            {
                if (mt is Vertex && vertices.Contains((Vertex)mt))
                    vertices.Remove((Vertex)mt);
            }

            //do vertices
            foreach (Vertex vert in vertices)
            {
                var p = new System.Windows.Media.Media3D.Point3D(vert.X, vert.Y, 0);
                p = transforms.Transform(p);

                //make sure we can make this change
                vert.PrivateProjectSuppressIDCheck(true);
                vert.X = p.X;
                vert.Y = p.Y;

                //restore proper ID checking in case there is an immediate abort
                vert.PrivateProjectSuppressIDCheck(false);
                change.Modify(vert);
            }

            //fixup any area vertices that got forgotten or were user defined
            foreach (Area area in Areas)
            {
                area.FixupAfterRotation();
            }

            ResetBoundary();

            // ValidateMove overwrites ErrorMsg with the first collection error, or clears it when
            // all are valid.
            ValidateMove(change);
        }

        /// <summary>
        /// Checks the area and vertex collections only, in that order, and returns the first
        /// IsValid message; bars are not part of AreaModel's list.
        /// </summary>
        public void ValidateMove(Change change)
        {
            change.ErrorMsg = mAreaModel.ValidateAll();
        }

        #endregion

        #region Problems and Warnings

        /// <summary>
        /// Reports at most one message per bar. Without an outside boundary it returns only the
        /// boundary message, since both bar checks read that boundary. With EnforceCover on, a bar
        /// fails when any outline corner is outside or nearer the boundary than the cover;
        /// otherwise it fails when it neither touches nor crosses the boundary.
        /// </summary>
        public IEnumerable<string> Problems()
        {
            var problems = new List<string>();

            if (!Boundary.HasABoundary)
            {
                problems.Add("Cannot define an outside boundary. This could be the result of multiple separated areas.");
                return problems;
            }

            foreach (Reinforcement r in Reinforcement)
            {
                if (mCriteria.EnforceCover)
                {
                    if (!ReinforcementIsWithinCover(r))
                        problems.Add("Reinforcement " + r.Name + " is closer than the cover distance.");
                }
                else
                {
                    if (!ReinforcementTouches(r))
                        problems.Add("Reinforcement " + r.Name + " does not touch the section.");
                }
            }

            return problems;
        }

        private readonly IModelCriteria mCriteria;

        /// <summary>
        /// Outline coordinates are relative to the bar, so each is offset by the bar position. The
        /// bar touches when any offset outline corner lies on the concrete boundary or, failing
        /// that, when any offset outline side crosses the outside boundary polygon. With no
        /// boundary, or a null outside polygon and no corner on the boundary, it returns false.
        /// </summary>
        public bool ReinforcementTouches(Reinforcement reinforcementR)
        {
            if (!Boundary.HasABoundary)
                return false;

            var loc = new Point3D(reinforcementR);
            if (!reinforcementR.Outlines.Any(
                poly => poly.CornerPoints.Any(
                    pt => Boundary.IsPointOnConcreteBoundary(new Point3D(pt.X + loc.X, pt.Y + loc.Y), true))))
            {
                //check for a crossing
                bool foundCrossing = false;
                IPolygon3D oRegion = Boundary.OutsideBoundary;
                foreach (IPolygon3D poly in reinforcementR.Outlines)
                {
                    foreach (ILine3D side in poly.Sides)
                    {
                        var s = new Line3D(new Point3D(side.StartPoint.X + loc.X, side.StartPoint.Y + loc.Y),
                            new Point3D(side.EndPoint.X + loc.X, side.EndPoint.Y + loc.Y));

                        if (oRegion != null && oRegion.GetAllBoundaryCrossings(s, true).Count > 0)
                        {
                            foundCrossing = true;
                            break;
                        }
                    }
                    if (foundCrossing)
                        break;
                }
                if (!foundCrossing)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Applies the same per-bar test as Problems but returns false at the first bad bar; an
        /// empty sequence returns true.
        /// </summary>
        public bool ReinforcementIsLocatedProperly(IEnumerable<Reinforcement> reinforcements)
        {
            foreach (Reinforcement r in reinforcements)
            {
                if (mCriteria.EnforceCover)
                {
                    if (!ReinforcementIsWithinCover(r))
                        return false;
                }
                else
                {
                    if (!ReinforcementTouches(r))
                        return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Every offset outline corner must give an inside hit and lie at least Cover - 0.1 from
        /// the boundary. Example: with Cover 2, a corner 1.95 from the boundary passes (1.95 ≥ 1.9)
        /// and one at 1.85 fails. A bar with no outlines passes.
        /// </summary>
        public bool ReinforcementIsWithinCover(Reinforcement r)
        {
            foreach (IPolygon3D poly in r.Outlines)
            {
                foreach (IPoint3D pt in poly.CornerPoints)
                {
                    Point3D pt2 = new Point3D(pt.X + r.X, pt.Y + r.Y, 0);

                    if (Boundary.InsideHitTest(pt2) == ETAreaHit.NO_HIT)
                        return false;
                    if (Boundary.DistanceToBoundary(pt2) < mCriteria.Cover - 0.1)
                        return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Always empty; no warnings are produced.
        /// </summary>
        public IEnumerable<string> Warnings()
        {
            return Enumerable.Empty<string>();
        }

        /// <summary>
        /// Tests the bounding box of the bar's base shape, placed at location, against the
        /// boundary; the names width and depth hold the largest X and Y of that shape. A null bar
        /// falls back to NextReinforcementTemplate. Example: a shape spanning -0.25 to 0.25 placed
        /// at (3, 4) tests corners (3.25, 3.75), (3.25, 4.25), (2.75, 4.25) and (2.75, 3.75).
        /// </summary>
        public string CheckBarFit(IPoint3D location, ReinforcementSection bar)
        {
            bar = bar ?? NextReinforcementTemplate;

            //message if any point of the reinforcement is inside the boundary hole
            double width = bar.BaseShape.AllBoundaryPoints().Max(pt => pt.X);
            double depth = bar.BaseShape.AllBoundaryPoints().Max(pt => pt.Y);
            double xMin = bar.BaseShape.AllBoundaryPoints().Min(pt => pt.X);
            double yMin = bar.BaseShape.AllBoundaryPoints().Min(pt => pt.Y);

            var points = new List<Point3D>
            {
                new Point3D(width + location.X, yMin + location.Y),
                new Point3D(width + location.X, depth + location.Y),
                new Point3D(xMin + location.X, depth + location.Y),
                new Point3D(xMin + location.X, yMin + location.Y)
            };
            // hits is deferred, so each Any below reruns HitTest on the corners.
            var hits = points.Select(pt => Boundary.HitTest(pt));

            // A hole hit is reported before an outside hit when the corners show both. Null means
            // no corner landed in a hole or missed the shape.
            if (hits.Any(t => t == ETAreaHit.HOLE_HIT))
                return "A bar is inside a hole";

            //might be odd but make sure the whole bar is within the boundary, touching is ok
            if (hits.Any(t => t == ETAreaHit.NO_HIT))
                return "A bar lies outside the shape";

            return null;
        }

        #endregion Problems

        //move selection or all points
        private void GetMoveablePoints(bool onlySelected,
            out List<Vertex> vertices, out List<Reinforcement> reinforcement)
        {
            // Returns new lists either way. For a selection it also adds, without duplicates,
            // every vertex of each selected area and, for non-customized areas, their center
            // vertex, so a selected area moves together with its defining points.
            if (!onlySelected)
            {
                //get all
                vertices = Vertices.ToList();
                reinforcement = mReinforcement.ToList();

                return;
            }

            //only returned selected
            reinforcement = Reinforcement.Where(rf => rf.IsSelected).ToList();
            vertices = Vertices.Where(v => v.IsSelected).ToList();

            //add any vertices with a customized vertex list or for the areas that are selected
            foreach (Area a in Areas.Where(a => a.IsSelected))
            {
                foreach (Vertex v in a.Vertices)
                {
                    if (!vertices.Contains(v))
                        vertices.Add(v);
                }
                if (a.Type != Area.AreaType.CustomizedVertexList && a.Center != null && !vertices.Contains(a.Center))
                    vertices.Add(a.Center);
            }
        }

        #region Extents

        /// <summary>
        /// With no vertices, returns a default Box3D. Selected extents include selected vertices,
        /// the outline corners of selected areas and selected bars; whole-model extents use
        /// vertices only. If vertices exist but nothing is selected, the corners keep their start
        /// values, MaxValue for the minimum and MinValue for the maximum.
        /// </summary>
        public Box3D BoundingBox(bool selectedItems)
        {
            if (Vertices.Any())
            {
                var min = selectedItems ? MinimumSelectedCoordinates : MinimumCoordinates;
                var max = selectedItems ? MaximumSelectedCoordinates : MaximumCoordinates;
                return new Box3D(min, max);
            }

            return new Box3D();
        }

        /// <summary>
        /// Width, height and depth of the vertex extents; all zero with no vertices. Bars do not
        /// count.
        /// </summary>
        public Point3D Size
        {
            get
            {
                var size = new Point3D(0D, 0D, 0D);

                if (Vertices.Any())
                {
                    Point3D tmpMin = MinimumCoordinates;
                    Point3D tmpMax = MaximumCoordinates;

                    size.X = tmpMax.X - tmpMin.X;
                    size.Y = tmpMax.Y - tmpMin.Y;
                    size.Z = tmpMax.Z - tmpMin.Z;
                }

                return size;
            }
        }

        /// <summary>
        /// Center of the vertex bounding box, not an area-weighted centroid. Example: x from 2 to
        /// 10 and y from 0 to 4 give (6, 2). With no vertices the start values MaxValue and
        /// MinValue cancel, giving 0 for X and Y.
        /// </summary>
        public Point3D GeometricCentroid
        {
            get
            {
                var max = MaximumCoordinates;
                var min = MinimumCoordinates;
                return new Point3D((max.X + min.X) / 2, (max.Y + min.Y) / 2, (max.Z + min.Z) / 2);
            }
        }

        /// <summary>
        /// Only X and Y are scanned; Z stays as the two-argument Point3D constructor sets it.
        /// MinimumCoordinates works the same way.
        /// </summary>
        public Point3D MaximumCoordinates
        {
            get
            {
                var max = new Point3D(double.MinValue, double.MinValue);

                foreach (Vertex n in mAreaModel.Vertices)
                {
                    if (n.X > max.X) max.X = n.X;
                    if (n.Y > max.Y) max.Y = n.Y;
                }

                return max;
            }
        }

        public Point3D MinimumCoordinates
        {
            get
            {
                var min = new Point3D(double.MaxValue, double.MaxValue);
                foreach (Vertex n in mAreaModel.Vertices)
                {
                    if (n.X < min.X) min.X = n.X;
                    if (n.Y < min.Y) min.Y = n.Y;
                }

                return min;
            }
        }

        /// <summary>
        /// Starts every coordinate at the opposite extreme and lets the callback widen it for each
        /// point SelectedExtents reports; the minimum works the same way from MaxValue.
        /// </summary>
        public Point3D MaximumSelectedCoordinates
        {
            get
            {
                var max = new Point3D(double.MinValue, double.MinValue, double.MinValue);
                Action<IPoint3D> expand = n =>
                {
                    if (n.X > max.X) max.X = n.X;
                    if (n.Y > max.Y) max.Y = n.Y;
                    if (n.Z > max.Z) max.Z = n.Z;
                };

                SelectedExtents(expand);
                return max;
            }
        }

        public Point3D MinimumSelectedCoordinates
        {
            get
            {
                var min = new Point3D(double.MaxValue, double.MaxValue, double.MaxValue);

                Action<IPoint3D> expand = n =>
                {
                    if (n.X < min.X) min.X = n.X;
                    if (n.Y < min.Y) min.Y = n.Y;
                    if (n.Z < min.Z) min.Z = n.Z;
                };

                SelectedExtents(expand);
                return min;
            }
        }

        /// <summary>
        /// Feeds each selected vertex, every outline corner of each selected area, and each
        /// selected bar to expand, so bars and areas widen the extents alongside vertices.
        /// </summary>
        private void SelectedExtents(Action<IPoint3D> expand)
        {
            //verticies
            foreach (Vertex v in mAreaModel.Vertices)
            {
                if (v.IsSelected) expand.Invoke(v);
            }

            //holes and such
            foreach (Area a in mAreaModel.Areas)
            {
                if (a.IsSelected)
                {
                    foreach (IPoint3D p in a.OutsideBoundary.CornerPoints)
                    {
                        expand.Invoke(p);
                    }
                }
            }

            //control points
            foreach (Reinforcement r in mReinforcement)
            {
                if (r.IsSelected) expand.Invoke(r);
            }
        }

        #endregion

        #region Copy

        //Properties that serve the mesh applications
        public MeshData Mesh
        {
            // Write and Read do not store the mesh; only DeepClone carries it across.
            get => mMesh;
            set => mMesh = value;
        }

        /// <summary>
        /// Generates copies of the structure objects using the information in modelData.
        /// Method: Linear, rectangular, circular, or mirror.
        /// </summary>
        /// <param name="objectsToCopy">Items from the model to be copied.</param>
        /// <param name="modelData">Various data points used in the copy process.</param>
        /// <param name="change">Change object to store modified objects.</param>
        public void GenerateCopies(IEnumerable<StructureObject> objectsToCopy, CopyInformation modelData, Change change, ref CopyMap map)
        {
            // Copies are added through the normal add paths, and each successful copy is recorded
            // in map as a source and new pair. Linear: copy i is offset by i times (SpacingX,
            // SpacingY) for i from 1 to Copies, with Z 0; example: Copies 3 and spacing (5, 0)
            // give offsets (5, 0), (10, 0) and (15, 0). Every object is copied at one offset
            // before the next offset is used.
            if (modelData.Method == CopyInformation.CopyMethod.LinearPattern)
            {
                var numberPoints = new List<IPoint3D>();

                double tempX = 0.0;
                double tempY = 0.0;
                double tempZ = 0.0;

                for (var i = 0; i < modelData.LinearPattern.Copies; i++)
                {
                    tempX = tempX + modelData.LinearPattern.SpacingX;
                    tempY = tempY + modelData.LinearPattern.SpacingY;
                    numberPoints.Add(new Point3D(tempX, tempY, tempZ));
                }

                foreach (Point3D point in numberPoints)
                {
                    foreach (StructureObject o in objectsToCopy)
                        GenerateTranslatedObject(o, point, modelData, change, ref map);
                }
            }
            else if (modelData.Method == CopyInformation.CopyMethod.RectangularPattern)
            {
                // Rectangular: builds a grid of (CopiesX + 1) columns by (CopiesY + 1) rows of
                // offsets that includes (0, 0), then drops that first entry so nothing is copied
                // onto itself. Example: CopiesX 2, CopiesY 1 and spacings 10 and 20 give x offsets
                // 0, 10, 20 on rows y 0 and 20, six in all and five after the drop.
                double tempX = 0.0;
                double tempY = 0.0;
                double tempZ = 0.0;

                var xList = new List<Point3D>();

                var initialPoint = new Point3D(tempX, tempY, tempZ);
                xList.Add(initialPoint);

                for (var j = 0; j < modelData.RectangularPattern.CopiesX; j++)
                {
                    tempX = tempX + modelData.RectangularPattern.SpacingX;
                    xList.Add(new Point3D(tempX, tempY, tempZ));
                }

                var xyList = new List<Point3D>();

                foreach (Point3D point in xList)
                {
                    xyList.Add(point);
                }

                for (var j = 0; j < modelData.RectangularPattern.CopiesY; j++)
                {
                    tempY = tempY + modelData.RectangularPattern.SpacingY;

                    foreach (Point3D point in xList)
                    {
                        xyList.Add(new Point3D(point.X, tempY, point.Z));
                    }
                }

             
                var modXYList = new List<Point3D>();

                foreach (Point3D point in xyList)
                {
                    modXYList.Add(point);
                }

                modXYList.RemoveAt(0);

                foreach (Point3D point in modXYList)
                {
                    foreach (StructureObject o in objectsToCopy)
                        GenerateTranslatedObject(o, point, modelData, change, ref map);
                }
            }
            else if (modelData.Method == CopyInformation.CopyMethod.CircularPattern)
            {
                // Circular and mirror copies handle only bars and areas; other selectable objects,
                // such as vertices, are skipped.
                foreach (StructureObject o in objectsToCopy)
                {
                    if (o is Reinforcement reinf)
                        spiReinforcement(reinf, modelData, change, ref map);
                    else if (o is Area area)
                        spinArea(area, modelData, change, ref map);
                }
            }
            else if (modelData.Method == CopyInformation.CopyMethod.MirrorCopy)
            {
                foreach (StructureObject o in objectsToCopy)
                {
                    if (o is Reinforcement reinf)
                        mirrorReinforcement(reinf, modelData, change, ref map);
                    else if (o is Area area)
                        mirrorArea(area, modelData, change, ref map);
                }
            }
        }

        /// <summary>
        /// Translates one object by moveBy and adds the result. A bar is skipped when another bar
        /// already sits at the target, and the new bar takes its section from the source.
        /// CustomizedVertexList areas are rebuilt from shifted vertex positions with the source as
        /// template; other areas from a shifted center and shifted control points with the same
        /// type.
        /// </summary>
        private void GenerateTranslatedObject(StructureObject o, IPoint3D moveBy, CopyInformation copy, Change change, ref CopyMap map)
        {
            if (o is Reinforcement reinf)
            {
                var pt3d = new Point3D(reinf);
                pt3d.MoveBy(moveBy.X, moveBy.Y, moveBy.Z);

                if (Reinforcement.FirstOrDefault(r => r.DistanceSquaredTo(pt3d).IsZero()) == null)
                {
                    Reinforcement newR = AddReinforcement(pt3d, change, reinf);
                    if (newR != null)
                    {
                        var item = new CopyItem<Reinforcement>()
                        {
                            Original = reinf,
                            New = newR
                        };
                        map.Reinforcement.Add(item);
                    }
                }
            }
            else if (o is Area area)
            {
                if (area.Type == Area.AreaType.CustomizedVertexList)
                {
                    var pts3dlist = new List<Point3D>();
                    foreach (Vertex v in area.Vertices)
                    {
                        var newPt = new Point3D(v);
                        newPt.MoveBy(moveBy.X, moveBy.Y, moveBy.Z);
                        pts3dlist.Add(newPt);
                    }
                    AddArea(pts3dlist, area, change);
                }
                else
                {
                    IEnumerable<IPoint3D> cPoints = area.GetControlPoints();

                    var cPt = new Point3D(area.Center);
                    cPt.MoveBy(moveBy.X, moveBy.Y, moveBy.Z);

                    var actPoints = new List<Point3D>();
                    foreach (Point3D pt in cPoints)
                    {
                        var newPt = new Point3D(pt);
                        newPt.MoveBy(moveBy.X, moveBy.Y, moveBy.Z);
                        actPoints.Add(newPt);
                    }
                    AddArea(cPt, actPoints, area.Type, change);
                }

                if (change.ErrorMsg == null)
                {
                    // Relies on a successful add appending the new area as the last item of the
                    // collection.
                    Area newA = mAreaModel.Areas.Last();
                    var item = new CopyItem<Area>()
                    {
                        Original = area,
                        New = newA
                    };
                    map.Areas.Add(item);
                }
            }
        }

        /// <summary>
        /// Converts pN to polar form about point, in the plane normal to axis: d is the in-plane
        /// distance and a the angle. For Z the angle runs from +X toward +Y, for X from +Y toward
        /// +Z, and for Y from +Z toward +X. Example about Z: (3, 4) relative to the origin gives d
        /// = 5 and a = atan2(4, 3) ≈ 0.927. The zero-component branches give the same values Atan2
        /// would, with a = 0 for a point on the axis.
        /// </summary>
        private void circularGeometry(Cartesian axis, IPoint3D pN, Point3D point, out double d, out double a)
        {
            double dx = pN.X - point.X;
            double dy = pN.Y - point.Y;
            double dz = pN.Z - point.Z;
            d = a = 0;
            switch (axis)
            {
                case Cartesian.X:
                    d = Math.Sqrt(dy * dy + dz * dz);
                    if (DoubleUtility.Equals(dy, 0))
                    {
                        if (DoubleUtility.Equals(dz, 0))
                            a = 0;
                        else
                            a = dz > 0 ? Math.PI/2 : -Math.PI / 2;
                    }else
                        a = Math.Atan2(dz, dy);
                    break;
                case Cartesian.Y:
                    d = Math.Sqrt(dx * dx + dz * dz);
                    if (DoubleUtility.Equals(dx, 0))
                    {
                        if (DoubleUtility.Equals(dz, 0))
                            a = 0;
                        else
                            a = dz > 0 ? 0 : Math.PI;
                    }
                    else
                        a = Math.Atan2(dx, dz);
                    break;
                case Cartesian.Z:
                    d = Math.Sqrt(dx * dx + dy * dy);
                    if (DoubleUtility.Equals(dx, 0))
                    {
                        if (DoubleUtility.Equals(dy, 0))
                            a = 0;
                        else
                            a = dy > 0 ? Math.PI / 2 : -Math.PI / 2;
                    }
                    else
                        a = Math.Atan2(dy, dx);
                    break;
            }
        }

        /// <summary>
        /// Inverse of circularGeometry: writes center plus (c, s) into the two in-plane coordinates
        /// in the same axis order, and leaves the coordinate along the axis as np already had it.
        /// </summary>
        private void nextCircularPoint(Point3D op, Cartesian axis, double c, double s, ref Point3D np)
        {
            switch (axis)
            {
                case Cartesian.X:
                    np.Y = c + op.Y;
                    np.Z = s + op.Z;
                    break;
                case Cartesian.Y:
                    np.Z = c + op.Z;
                    np.X = s + op.X;
                    break;
                case Cartesian.Z:
                    np.X = c + op.X;
                    np.Y = s + op.Y;
                    break;
            }
        }
        /// <summary>
        /// Copy i sits at angle a + i × IncrementAngle on the same radius. Example: (5, 0) about
        /// the origin on Z with IncrementAngle π/2 and 2 copies gives (0, 5) and (-5, 0). newPoint1
        /// is reused and updated in place on each pass; positions already holding a bar are
        /// skipped, and the new bar is taken as the last one in the store.
        /// </summary>
        private void spiReinforcement(Reinforcement reonforcement, CopyInformation copy, Change change, ref CopyMap map)
        {
            Point3D newPoint1;
            Reinforcement p1 = reonforcement;
            double d, a;
            circularGeometry(copy.CircularPattern.RotationAxis, p1, copy.CircularPattern.CenterPoint.Point, out d, out a);
            newPoint1 = new Point3D(p1);
            double da = copy.CircularPattern.IncrementAngle;
            for (int i = 1; i <= copy.CircularPattern.Copies; i++)
            {
                double ca = a + i * da;
                double ct = d * Math.Cos(ca);
                double st = d * Math.Sin(ca);
                nextCircularPoint(copy.CircularPattern.CenterPoint.Point, copy.CircularPattern.RotationAxis, ct, st, ref newPoint1);
                if ((Reinforcement.FirstOrDefault(r => r.DistanceSquaredTo(newPoint1).IsZero())) == null)
                {
                    AddReinforcement(newPoint1, change, reonforcement);
                    if (change.ErrorMsg == null)
                    {
                        Reinforcement v = Reinforcement.Last();
                        CopyItem<Reinforcement> item = new CopyItem<Reinforcement>()
                        {
                            Original = reonforcement,
                            New = v
                        };
                        map.Reinforcement.Add(item);
                    }
                }
            }
        }

        /// <summary>
        /// Copy i rotates a polygon of the area's vertices by i × IncrementAngle and adds it with a
        /// clone of the area as template. Non-customized copies get a center vertex at the rotated
        /// polygon's centroid; a Rectangle adds the angle to Theta, and an EqualSidedPolygon sets
        /// Theta to the direction from that center to the first corner.
        /// </summary>
        private void spinArea(Area a, CopyInformation copy, Change change, ref CopyMap map)
        {
            double da = copy.CircularPattern.IncrementAngle;
            for (int i = 1; i <= copy.CircularPattern.Copies; i++)
            {
                Area clone = new Area(a);
                double angle = i * da;
                IPolygon3D po = new Polygon3D(a.Vertices);
                spinChain(ref po, copy, angle);
                if (a.Type != Area.AreaType.CustomizedVertexList)
                {
                    Vertex v = mAreaModel.FindOrCreateVertex(po.Centroid, change);
                    clone.Center = v;
                    if (a.Type == Area.AreaType.Rectangle)
                        clone.Theta += angle;
                    else if (a.Type == Area.AreaType.EqualSidedPolygon)
                        clone.Theta = Math.Atan2(po.CornerPoints.ElementAt(0).Y - v.Y, po.CornerPoints.ElementAt(0).X - v.X);
                }
                mAreaModel.AddArea(po.CornerPoints, clone, change);
                if (change.ErrorMsg == null)
                {
                    Area v = mAreaModel.Areas.Last();
                    CopyItem<Area> item = new CopyItem<Area>()
                    {
                        Original = a,
                            New = v
                    };
                    map.Areas.Add(item);
                }
            }

        }

        /// <summary>
        /// Rotates every corner of pCh by dA about the pattern center, using the same polar round
        /// trip as the bar copy, and replaces pCh with a new polygon of the rotated points.
        /// </summary>
        private void spinChain(ref IPolygon3D pCh, CopyInformation copy, double dA)
        {
            int j = pCh.CornerCount;
            IPoint3D p3D;
            double[] cts=new double[j], a=new double[j];
            Point3D[] pts=new Point3D[j];
            var p = new Point3D();
            double ca, st, ct;
            int i;
            for (i = 0; i < j; i++)
            {
                p3D = pCh.Corner(i);
                if (p3D != null)
                {
                    cts[i] =a[i] = 0;
                    p.X = p3D.X;
                    p.Y = p3D.Y;
                    p.Z = p3D.Z;
                    circularGeometry(copy.CircularPattern.RotationAxis, p, copy.CircularPattern.CenterPoint.Point, out cts[i], out a[i]);
                    pts[i] = new Point3D(p3D);
                }
            }
            for (i = 0; i < j; i++)
            {
                ca = a[i] + dA;
                ct = cts[i] * Math.Cos(ca);
                st = cts[i] * Math.Sin(ca);
                nextCircularPoint(copy.CircularPattern.CenterPoint.Point, copy.CircularPattern.RotationAxis, ct, st, ref pts[i]);
            }
            pCh=new Polygon3D(pts);
        }

        /// <summary>
        /// A bar on the mirror plane is not copied, since its mirror image is the same point; other
        /// bars are mirrored and added with the source bar as template.
        /// </summary>
        private void mirrorReinforcement(Reinforcement c, CopyInformation copy, Change change, ref CopyMap map)
        {
            Reinforcement p1 = c;
            if (!DoubleUtility.IsZero(copy.MirrorPattern.Plane.DistanceTo(p1)))
            {
                Point3D newPoint1 = copy.MirrorPattern.Plane.Mirror(p1);
                AddReinforcement(newPoint1, change, c);
                if (change.ErrorMsg == null)
                {
                    Reinforcement v = Reinforcement.Last();
                    CopyItem<Reinforcement> item = new CopyItem<Reinforcement>()
                    {
                        Original = c,
                            New = v
                    };
                    map.Reinforcement.Add(item);
                }
            }
        }
        /// <summary>
        /// Mirrors each outside-boundary corner, keeping corners on the plane as they are, and adds
        /// the result as a new area with the source as template.
        /// </summary>
        private void mirrorArea(Area a, CopyInformation copy, Change change, ref CopyMap map)
        {
            IPolygon3D poly=a.OutsideBoundary;
            var pts=new List<Point3D>();
            foreach(Point3D pt in poly.CornerPoints)
            {
                if(!DoubleUtility.IsZero(copy.MirrorPattern.Plane.DistanceTo(pt)))
                {
                    Point3D newPoint1 = copy.MirrorPattern.Plane.Mirror(pt);
                    pts.Add(newPoint1);
                }else
                    pts.Add(pt);
            }
                mAreaModel.AddArea(pts, a, change);
                if (change.ErrorMsg == null)
                {
                    Area v = mAreaModel.Areas.Last();
                    CopyItem<Area> item = new CopyItem<Area>()
                    {
                        Original = a,
                        New = v
                    };
                    map.Areas.Add(item);
                }
        }

        #endregion Copy

        #region Export DXF

        /// <summary>
        /// Exports all model structural objects to DXF format.
        /// </summary>
        public bool ExportDxf(string filePath, IDXFExportControl control)
        {
            // Get total object count and start export dialog
            control.SetInitialCounts(
            0,
            Reinforcement.Count(),
            Vertices.Count(),
            0,
            0,
            Areas.Count(),
            0, 
            Reinforcement.Count(r => r.IsSelected),    
            Vertices.Count(v => v.IsSelected),         
            0,
            0,
            Areas.Count(a => a.IsSelected));

            // Cancelling the dialog returns false with nothing written. Each category is exported
            // only when enabled and can be limited to selected items. Circle areas go out as a
            // radius and center pair and all other areas as polygons of their vertices; the unused
            // lists are sent empty on layer "0".
            if (!control.CollectInput())
                return false;

            // Retrieve export input from the control
            double unitFactor = control.UnitFactor;
            bool swapYandZ = control.SwapYandZ;

            // Write the reinforcement points to cad
            var pointExports = new List<IPoint3D>();

            if (control.ExportReinforcement)
            {
                IReadOnlyList<Reinforcement> bars = mReinforcement;
                if (control.UseSelectedItems)
                    bars = Reinforcement.Where(p => p.IsSelected).ToList();
                foreach (Reinforcement pt in bars)
                {
                    Point3D sc = Point3DTodxf(pt, unitFactor, swapYandZ);
                    pointExports.Add(sc);
                }
            }

            // Write the vertices to CAD
            var vertexExports = new List<IPoint3D>();

            if (control.ExportVertices)
            {
                IEnumerable<IPoint3D> vertices = Vertices;
                if (control.UseSelectedItems)
                    vertices = Vertices.Where(p => p.IsSelected).ToList();
                foreach (IPoint3D pt in vertices)
                {
                    Point3D sc = Point3DTodxf(pt, unitFactor, swapYandZ);
                    vertexExports.Add(sc);
                }
            }

            // Write Areas To CAD
            var polygonsExportable = new List<IPolygon3D>();
            var polyCirclesExportable = new List<Tuple<double, IPoint3D>>();

            if (control.ExportAreas)
            {
                IReadOnlyList<Area> areas = Areas;
                if (control.UseSelectedItems)
                    areas = Areas.Where(p => p.IsSelected).ToList();
                foreach (Area area in areas)
                {
                    var po = new Polygon3D();

                    if (area.Type == Area.AreaType.Circle)
                    {
                        // The radius is divided by the unit factor in the same way as the
                        // coordinates.
                        polyCirclesExportable.Add(new Tuple<double, IPoint3D>(area.Radius / unitFactor, Point3DTodxf(area.Centroid, unitFactor, swapYandZ)));
                    }
                    else
                    {
                        for (int i = 0; i < area.Vertices.Count(); i++)
                        {
                            Point3D sc = Point3DTodxf(area.Vertices.ElementAt(i), unitFactor, swapYandZ);
                            po.AddCorner(sc, i == area.Vertices.Count() - 1);
                        }
                        polygonsExportable.Add(po);
                    }
                }
            }

            // Call the actual DXF export code
            DXFSupport.Instance.WriteCADFile(filePath, pointExports, control.LoadPointLayer, 
                vertexExports, control.VertexLayer, 
                new List<IPoint3D>(), "0",
                new List<ILine3D>(), "0",
                new List<ILine3D>(), "0",
                polygonsExportable, control.AreaLayer, polyCirclesExportable);

            return true;
        }

        /// <summary>
        /// A function to rotate points for DXF export
        /// </summary>
        private Point3D Point3DTodxf(IPoint3D p, double mCoordinateScale, bool mSwapYZ, IPoint3D insert = null)
        {
            // Divides each coordinate by the scale; with swapping it puts Z into Y and Y into Z
            // and negates X. insert is added after scaling, in the swapped layout when swapping.
            // Example: (2, 3, 4) at scale 2 with swapping gives (-1, 2, 1.5), and an insert of (1,
            // 1, 1) then makes it (-2, 3, 2.5). A non-positive scale leaves the scaled point at
            // the origin.
            Debugging.AssertCondition(mCoordinateScale > 0, "Zero or negative coordinate scale in DXF Export");

            var newpoint = new Point3D(0d, 0d, 0d);
            if (mCoordinateScale > 0)
            {
                newpoint.X = p.X / mCoordinateScale;

                if (mSwapYZ)
                {
                    newpoint.Y = p.Z / mCoordinateScale;
                    newpoint.Z = p.Y / mCoordinateScale;
                    newpoint.X = newpoint.X * -1;
                }
                else
                {
                    newpoint.Y = p.Y / mCoordinateScale;
                    newpoint.Z = p.Z / mCoordinateScale;
                }
            }

            if (insert != null)
            {
                if (mSwapYZ)
                {
                    newpoint.X -= insert.X;
                    newpoint.Z += insert.Y;
                    newpoint.Y += insert.Z;
                }
                else
                {
                    newpoint.X += insert.X;
                    newpoint.Y += insert.Y;
                    newpoint.Z += insert.Z;
                }
            }
            return newpoint;
        }

        #endregion Export DXF

        #region Import DXF

        /// <summary>
        /// Returns true only when there is an error, prompts are on and the user answers No.
        /// Answering Yes turns prompts off for the rest of the import, so later errors return false
        /// and the import carries on.
        /// </summary>
        private bool ReportErrorsAndExit(string error)
        {
            if (!string.IsNullOrEmpty(error) && mShowImportMessages)
            {
                if (MessageBox.Show("Import error: " + error +
                    "\r\n  Continue anyway (further messages will be suppressed)?",
                    "ConcreteSection", MessageBoxButton.YesNo, MessageBoxImage.Warning) == MessageBoxResult.No)
                {
                    return true;
                }
                mShowImportMessages = false;
            }
            return false;
        }

        /// <summary>
        /// ImportDxf turns prompts on before the adding phase of each import.
        /// </summary>
        private bool mShowImportMessages;

        /// <summary>
        /// Reads a DXF file into the model: after the counts and the user's settings, the requested
        /// object lists are gathered; polygons from circles, ellipses, solids and polylines become
        /// areas shaped by the slab template, point supports become bars using the PointSupport
        /// template, and plain points become vertices. Every coordinate passes through Point3DTodxf
        /// with the chosen scale, swap and insertion point.
        /// </summary>
        public void ImportDxf(string filePath, IDXFImportControl control, Change change)
        {
            Debugging.AssertObject(control, "import dxf control is not defined");

            //verify file exists
            if (!File.Exists(filePath))
            {
                change.ErrorMsg = "The requested dxf file could not be found.";
                return;
            }

            //get number of objects in file for file progress count
            List<DXFSupport.CadFileInformation> fileInformationTypes;
            Point3D totalPointLineCircleCount;
            Point3D totalPolylineEllipseSolidCount;
            DXFSupport.Instance.GetCadFileCounts(filePath, out fileInformationTypes, out totalPointLineCircleCount, out totalPolylineEllipseSolidCount);
            control.SetInitialCounts(fileInformationTypes, totalPointLineCircleCount, totalPolylineEllipseSolidCount);

            //get settings from user
            if (!control.CollectInput())
            {
                change.ErrorMsg = "Import dialog was cancelled.";
                return;
            }

            List<Tuple<Point3D, string>> cadPointSupports;
            List<Tuple<Point3D, string>> cadReinforcementPoints;
            List<Tuple<Point3D, string>> cadVertexPoints;
            DXFSupport.Instance.GetCadObjects(filePath,
                false, out cadReinforcementPoints, control.ImportPointSupportsPoints,
                out cadPointSupports, control.ImportVertices,
                out cadVertexPoints, false,
                out List<Tuple<Line3D, string>> cadRebar, false,
                out List<Tuple<Line3D, string>> dbLine, false,
                out List<Tuple<Line3D, string>> dbLine2, false,
                out List<Tuple<Line3D, string>> dbLine3, control.ImportSlabCircles,
                out List<Tuple<Polygon3D, string>> cadPolygonsCircles, control.ImportSlabEllipse,
                out List<Tuple<Polygon3D, string>> cadEllipses, control.ImportSlabPolylines,
                out List<Tuple<Polygon3D, string>> cadPolylines, control.ImportSlabSolids,
                out List<Tuple<Polygon3D, string>> cadSolids, control.ImportLayers,
                control.ArcCircleSegments);

            mShowImportMessages = true;


            //import setting
            bool doSwapYandZ = control.SwapYandZ;
            double unitFactor = control.UnitFactor;
            Area slab = control.Slab;
            // New areas are named from the slab's name; with per-layer naming, each polygon's
            // layer name is appended to it.
            SetSmartNamePrefix(typeof(Area), slab.Name);


            //import the slab
            foreach(var data in cadPolygonsCircles)
            {
                if (control.UserLayerNames)
                    SetSmartNamePrefix(typeof(Area), slab.Name + data.Item2);

                var vs = new List<Point3D>();
                foreach (Point3D v in data.Item1.CornerPoints)
                    vs.Add(Point3DTodxf(v, unitFactor, doSwapYandZ, control.InsertionPoint));
                AddArea(vs, slab, change);
                // Each area add is checked right away; answering No at the prompt stops the import
                // and leaves earlier additions in place.
                if (ReportErrorsAndExit(change.ErrorMsg))
                    return;
            }

            foreach (var data in cadEllipses)
            {
                if (control.UserLayerNames)
                    SetSmartNamePrefix(typeof(Area), slab.Name + data.Item2);

                var vs = new List<Point3D>();
                foreach (Point3D v in data.Item1.CornerPoints)
                    vs.Add(Point3DTodxf(v, unitFactor, doSwapYandZ, control.InsertionPoint));
                AddArea(vs, slab, change);
                if (ReportErrorsAndExit(change.ErrorMsg))
                    return;
            }

            foreach (var data in cadSolids)
            {
                if (control.UserLayerNames)
                    SetSmartNamePrefix(typeof(Area), slab.Name + data.Item2);

                var vs = new List<Point3D>();
                foreach (Point3D v in data.Item1.CornerPoints)
                    vs.Add(Point3DTodxf(v, unitFactor, doSwapYandZ, control.InsertionPoint));
                AddArea(vs, slab, change);
                if (ReportErrorsAndExit(change.ErrorMsg))
                    return;
            }

            foreach (var data in cadPolylines)
            {
                if (control.UserLayerNames)
                    SetSmartNamePrefix(typeof(Area), slab.Name + data.Item2);

                var vs = new List<Point3D>();
                foreach (Point3D v in data.Item1.CornerPoints)
                    vs.Add(Point3DTodxf(v, unitFactor, doSwapYandZ, control.InsertionPoint));
                AddArea(vs, slab, change);
                if (ReportErrorsAndExit(change.ErrorMsg))
                    return;
            }

            //import point supports
            Reinforcement supportShape = control.PointSupport;

            if(cadPointSupports.Count > 0)
                SetSmartNamePrefix(typeof(Reinforcement), supportShape.Name);

            foreach (var data in cadPointSupports)
            {
                // Here the check comes before each add, so it reports the previous add's outcome;
                // the last support's result stays in ErrorMsg for the caller.
                if (ReportErrorsAndExit(change.ErrorMsg))
                    return;

                Point3D sc = Point3DTodxf(data.Item1, unitFactor, doSwapYandZ, control.InsertionPoint);
                AddReinforcement(sc, change, supportShape);
            }

            //import vertices
            foreach (var data in cadVertexPoints)
            {
                if (ReportErrorsAndExit(change.ErrorMsg))
                    return;

                Point3D sc = Point3DTodxf(data.Item1, unitFactor, doSwapYandZ, control.InsertionPoint);
                // An existing vertex within the nodal tolerance is reused instead of duplicated.
                mAreaModel.FindOrCreateVertex(sc, change);
            }
        }
        #endregion Import DXF

        #region Data Read/Write

        /// <summary>
        /// Stream layout: version marker, area model (concrete, vertices, areas), reinforcement,
        /// then the marker again. Read consumes the same order, so both must change together; the
        /// mesh is not stored.
        /// </summary>
        public void Write(BinaryWriter stream)
        {
            stream.Write(20171024);

            mAreaModel.Write(stream);

            mReinforcement.Write(stream);

            stream.Write(20171024);
        }

        /// <summary>
        /// CheckVersion returns the version read at the start, and DoubleCheckVersion compares it
        /// with the trailing marker after both stores are read.
        /// </summary>
        public void Read(BinaryReader stream, ReadReference project)
        {
            int version = ReadFile.CheckVersion(stream, nameof(Model), 20171024);

            mAreaModel.Read(stream, project);

            mReinforcement.Read(stream, project);

            ReadFile.DoubleCheckVersion(stream, version);
        }

        /// <summary>
        /// Registers every object listed by AllSelectableObjects in a fresh ReadReference.
        /// </summary>
        public ReadReference BuildReadReference()
        {
            //put all information in read reference
            var project = new ReadReference();
            AllSelectableObjects.ToList().ForEach(obj => project.SetObject(obj));
            return (project);
        }

        #endregion

        /// <summary>
        /// Sets the naming prefix of the collection that stores objectType; a type without a
        /// collection is ignored.
        /// </summary>
        public void SetSmartNamePrefix(Type objectType, string prefix)
        {
            IModelCollection collection = GetCollection(objectType);
            if (collection != null)
                collection.NamePrefix = prefix;
        }

        /// <summary>
        /// Returns 0 when no collection stores objectType.
        /// </summary>
        public int MaxNameIndex(Type objectType, string prefix)
        {
            IModelCollection collection = GetCollection(objectType);
            return collection?.MaxNameIndex(prefix) ?? 0;
        }

        private readonly IEnumerable<IModelCollection> mAllCollections;
        /// <summary>
        /// Matches DataType exactly, so a derived type finds no collection.
        /// </summary>
        private IModelCollection GetCollection(Type dataType)
        {
            return mAllCollections.FirstOrDefault(c => c.DataType == dataType);
        }

        #region Data Members

        private readonly ReinforcementModel mReinforcement;

        private readonly AreaModel mAreaModel;

        private MeshData mMesh;

        #endregion Data Members

        #region Interface

        /// <summary>
        /// Adds the sequence that AllSelectableObjects gathers to the managing-collection contract.
        /// </summary>
        private interface IModelCollection : IManagingCollection
        {
            IEnumerable<StructureObject> SelectableChildren { get; }
        }

        /// <summary>
        /// This override accepts any pair of bars; new names use the prefix "R".
        /// </summary>
        private class ReinforcementModel : ModelCollection<Reinforcement>
        {
            private IModelCriteria mCriteria;

            public ReinforcementModel(IModelCriteria criteria)
                : base("Reinforcement")
            {
                Debugging.AssertObject(criteria, "criteria sent to ReinforcementModel");

                mCriteria = criteria;
            }

            protected override string Validate(Reinforcement i, Reinforcement j)
            {
                return null;
            }

            protected override string DefaultPrefix => "R";
        }

        /// <summary>
        /// This override accepts any pair of areas; the name prefix comes from
        /// DefaultAreaNamePrefix.
        /// </summary>
        private class AreaCollection : ModelCollection<Area>
        {
            public AreaCollection()
                : base("Area")
            {
            }

            protected override string Validate(Area iObject, Area jObject)
            {
                return null;
            }

            protected override string DefaultPrefix => DefaultAreaNamePrefix.Text;
        }

        #endregion Interface

        #region Area Model

        /// <summary>
        /// Owns vertices, areas, concrete and the overall boundary. Areas refer to shared Vertex
        /// objects found or created by position within the nodal tolerance, so adjoining areas
        /// share corners, and vertices no area observes are removed by CleanUpVertices after
        /// modifications.
        /// </summary>
        private class AreaModel
        {
            public AreaModel(IModelCriteria criteria)
            {
                mAreas = new AreaCollection();
                mVertices = new VertexCollection(criteria);
                this.mCriteria = criteria;
                mAllCollections = new List<IModelCollection> { mAreas, mVertices };
                // Falls back to Concrete.Default when the database lookup yields nothing or a
                // material that is not Concrete.
                mConcrete = (MaterialDatabase.DB.MaterialFromPath("IXRARIX\\Concrete\\Concrete (F'c = 4 ksi)") as Concrete) ?? Concrete.Default;
                mOverallBoundary = new ModelBoundary();
            }

            #region Areas

            public IReadOnlyList<Area> Areas => mAreas;

            /// <summary>
            /// The three AddArea overloads turn points into vertices through FindOrCreateVertices,
            /// build the area with the next name unless one is supplied, and pass it to
            /// InternalAddArea.
            /// </summary>
            public void AddArea(IPoint3D center, IEnumerable<IPoint3D> areaPoints, Area.AreaType type, Change change)
            {
                Vertex centerPt = FindOrCreateVertex(center, change);
                List<Vertex> areaBase = FindOrCreateVertices(areaPoints, change);

                var newA = new Area(mAreas.NextName(), centerPt, type, areaBase);
                InternalAddArea(newA, change);
            }

            public void AddArea(IEnumerable<IPoint3D> areaPoints, Area template, Change change)
            {
                List<Vertex> areaBase = FindOrCreateVertices(areaPoints, change);
                var newA = new Area(mAreas.NextName(), areaBase, template);
                InternalAddArea(newA, change);
            }

            public Area AddArea(IEnumerable<IPoint3D> areaPoints, string areaName, Change change)
            {
                List<Vertex> areaBase = FindOrCreateVertices(areaPoints, change);

                // A null or empty name takes the next generated name.
                if (areaName == null || areaName.Length < 1)
                    areaName = mAreas.NextName();

                var newA = new Area(areaName, areaBase);
                InternalAddArea(newA, change);
                return newA;
            }

            /// <summary>
            /// Validates the area alone and then against the store. Before storing it, the area is
            /// flagged as a hole when every outside-boundary corner hits some existing area.
            /// Example: with a 0–10 square stored, a 2–4 square has all four corners inside and
            /// becomes a hole, while a square reaching to 12 has an outside corner and is not
            /// flagged.
            /// </summary>
            private void InternalAddArea(Area area, Change change)
            {
                change.ErrorMsg = area.IsValid();
                if (change.ErrorMsg == null)
                {
                    change.ErrorMsg = mAreas.Validate(area);
                    if (change.ErrorMsg == null)
                    {
                        int outsidePts = 0;
                        foreach (IPoint3D p in area.OutsideBoundary.CornerPoints)
                        {
                            int insideAreas = 0;
                            foreach (Area a in mAreas)
                            {
                                if (a.HitTest(p) != ETAreaHit.NO_HIT)
                                    ++insideAreas;
                            }
                            if (insideAreas == 0)
                            {
                                ++outsidePts;
                            }
                        }

                        if (outsidePts == 0)
                            area.IsHole = true;

                        mAreas.Add(area);
                        change.Add(area);
                    }
                }

                // The boundary is recomputed only on success.
                if (change.ErrorMsg == null)
                    ResetBoundary();
            }

            /// <summary>
            /// Templates with NotUserVertexPolygon get their boundary regenerated from their
            /// control points, finding or creating vertices for them, before the store applies the
            /// pair. Vertices left without an area are then removed and, on success, the boundary
            /// is recomputed.
            /// </summary>
            public void ModifyArea(Area original, Area template, Change change)
            {
                if (template.NotUserVertexPolygon)
                {
                    IEnumerable<IPoint3D> cPts = template.GetControlPoints();
                    List<Vertex> areaBase = FindOrCreateVertices(cPts, change);
                    template.ModifyOutsideBoundary(areaBase, original.Type != template.Type);
                }

                mAreas.Modify(original, template, change);
                CleanUpVertices(change);
                if (change.ErrorMsg == null)
                    ResetBoundary();
            }

            /// <summary>
            /// Batch form of ModifyArea: all templates are regenerated first, then the store
            /// applies the whole set in one call.
            /// </summary>
            public void ModifyAreas(ModificationSet<Area> areas, Change change)
            {
                foreach (ModificationPair<Area> mod in areas)
                {
                    if (mod.Template.NotUserVertexPolygon)
                    {
                        IEnumerable<IPoint3D> cPts = mod.Template.GetControlPoints();
                        List<Vertex> areaBase = FindOrCreateVertices(cPts, change);
                        mod.Template.ModifyOutsideBoundary(areaBase, mod.Original.Type != mod.Template.Type);
                    }
                }

                mAreas.Modify(areas, change);
                CleanUpVertices(change);
                if (change.ErrorMsg == null)
                    ResetBoundary();
            }

            public void MergeAreas(Change change)
            {
                Merger.Merge(mVertices, mAreas, mCriteria.NodalTolerance,
                                    (pt, c) => FindOrCreateVertex(pt, c),
                                    (hole, c) => AddArea(hole.CornerPoints, (string)null, c).Map(a => a.IsHole = true), change);

            }

            #endregion Areas

            #region Vertices

            public IEnumerable<Vertex> Vertices => mVertices;

            public bool VertexNamesAreValid()
            {
                return mVertices.NamesAreValid();
            }

            /// <summary>
            /// Counts the areas whose vertex list contains v.
            /// </summary>
            public int AreasAt(Vertex v, bool countSubRegions)
            {
                return mAreas.Count(a => a.Vertices.Contains(v));
            }

            public void AddVertex(double x, double y, double z, Change change)
            {
                var pos = new Point3D(x, y, z);
                AddVertices(new IPoint3D[] { pos }, change);
            }

            /// <summary>
            /// Stops at the first failing position; earlier positions stay added.
            /// </summary>
            public void AddVertices(IEnumerable<IPoint3D> locations, Change change)
            {
                foreach (IPoint3D position in locations)
                {
                    InternalAddVertex(position, change, out Vertex newVert, out Vertex conflictingVert);
                    if (change.ErrorMsg != null)
                        return;
                }
            }

            /// <summary>
            /// Shifts a non-customized area: its control points and center move by moveAmount in X
            /// and Y, vertices are found or created there, a template area is validated and
            /// applied, and the original also has its center and vertices set directly. Vertices
            /// left unused are then removed. Customized areas and zero moves are rejected with an
            /// error.
            /// </summary>
            public void MoveArea(Area original, IPoint3D moveAmount, Change change)
            {
                Debugging.AssertCondition(original.Type != Area.AreaType.CustomizedVertexList, "Can modify customized area center");

                if (original.Type == Area.AreaType.CustomizedVertexList)
                {
                    change.ErrorMsg = "Tried to modify a customized area's center";
                    return;
                }

                if ((new Point3D(0, 0, 0)).DistanceSquaredTo(moveAmount).IsZero())
                {
                    change.ErrorMsg = "Move amount is zero";
                    return;
                }

                IEnumerable<IPoint3D> cPts = original.GetControlPoints();
                var adjPts = new List<Point3D>();
                foreach (IPoint3D pt in cPts)
                {
                    // Only X and Y are passed, so the shifted points take the two-argument
                    // constructor's Z.
                    adjPts.Add(new Point3D(pt.X + moveAmount.X, pt.Y + moveAmount.Y));
                }                
                List<Vertex> areaBase = FindOrCreateVertices(adjPts, change);
                if (change.ErrorMsg != null)
                    return;

                var adjCenter = new Point3D(original.Center.X + moveAmount.X, original.Center.Y + moveAmount.Y);
                Vertex centerPt = FindOrCreateVertex(adjCenter, change);
                if (change.ErrorMsg != null)
                    return;

                var tmpl = new Area(centerPt, areaBase, original);
                change.ErrorMsg = tmpl.IsValid();
                if (change.ErrorMsg != null)
                    return;

                mAreas.Modify(original, tmpl, change);
                original.PrivateProjectSetBoundary(centerPt, areaBase);

                CleanUpVertices(change);
                if (change.ErrorMsg == null)
                    ResetBoundary();
            }

            /// <summary>
            /// For each pair whose position or name differs, a rename is applied to the stored
            /// vertex, every non-customized area using the old vertex is queued to move by the
            /// position change, and the vertex itself is modified when customized areas use it.
            /// Queued areas then move as whole shapes, every area rebuilds its boundary, unused
            /// vertices are removed and the boundary is recomputed. A vertex keeping its name and
            /// used by no customized area is not itself modified; its areas move onto new vertices.
            /// </summary>
            public void ModifyVertices(ModificationSet<Vertex> verts, Change change)
            {
                Debugging.AssertObject(verts, "verts sent to area manager's ModifyVertices");
                if (verts.Count < 1)
                    return;

                var areaMoves = new List<Tuple<Area, IPoint3D>>();
                foreach (ModificationPair<Vertex> vm in verts)
                {
                    Vertex oVert = vm.Original;                    
                    Vertex nVert = vm.Template;
                    var moved = new Point3D(nVert.X - oVert.X, nVert.Y - oVert.Y);


                    if (!oVert.IsSameLocation(nVert) || oVert.Name != nVert.Name)
                    {
                        if (oVert.Name != nVert.Name)
                        {
                            mVertices.Modify(oVert, nVert, change);
                            if (change.ErrorMsg != null)
                                return;
                        }

                        //modify areas
                        IEnumerable<Area> customizedAreas = mAreas.Where(a => a.Type == Area.AreaType.CustomizedVertexList && a.UsesVertex(oVert));
                        using (IEnumerator<Area> nonCustomizedAreas = mAreas.Where(a => a.Type != Area.AreaType.CustomizedVertexList && a.UsesVertex(oVert)).GetEnumerator())
                        {
                            while (nonCustomizedAreas.MoveNext())
                            {
                                Area pa = nonCustomizedAreas.Current;
                                // An area is queued once, with the shift of the first of its
                                // vertices met; later vertices of the same area add nothing.
                                // Example: moving a rectangle corner from (0, 0) to (2, 1) moves
                                // the whole rectangle by (2, 1).
                                if (!areaMoves.Any(tup => tup.Item1 == pa))
                                    areaMoves.Add(new Tuple<Area, IPoint3D>(pa, moved));
                            }
                        }
                        if (customizedAreas.Count() > 0)
                        {
                            mVertices.Modify(oVert, nVert, change);
                            if (change.ErrorMsg != null)
                                return;
                        }
                    }
                }

                if (areaMoves.Count() > 0)
                {
                    foreach (Tuple<Area, IPoint3D> de in areaMoves)
                    {
                        MoveArea(de.Item1, de.Item2, change);
                        if (change.ErrorMsg != null)
                            return;
                    }
                }

                // SetupBoundary returning false for any area stops with an error, after the
                // earlier changes have been applied.
                foreach (Area a in Areas)
                {
                    if (!a.SetupBoundary())
                    {
                        change.ErrorMsg = "Modifying vertices created an invalid boundary";
                        return;
                    }
                }

                CleanUpVertices(change);
                if (change.ErrorMsg == null)
                    ResetBoundary();
            }

            /// <summary>
            /// The name is taken before validation. On a collection conflict newVert is set to
            /// null, and conflictingVert is always null here. A vertex failing its own IsValid is
            /// still returned but not added.
            /// </summary>
            private void InternalAddVertex(IPoint3D pt, Change change, out Vertex newVert, out Vertex conflictingVert)
            {
                Debugging.AssertCondition(pt != null && !pt.IsUndefined(), "bad pt sent to InternalAddVertex");
                string vertName = mVertices.NextName();
                newVert = new Vertex(vertName, pt);
                conflictingVert = null;

                change.ErrorMsg = newVert.IsValid();
                if (change.ErrorMsg == null)
                {
                    change.ErrorMsg = mVertices.Validate(newVert);
                    if (change.ErrorMsg == null)
                    {
                        mVertices.Add(newVert);
                        change.Add(newVert);
                    }
                    else
                    {
                        newVert = null;
                    }
                }

                if (change.ErrorMsg == null)
                    ResetBoundary();
            }

            /// <summary>
            /// Returns one entry per point in input order; points within tolerance of the same
            /// stored vertex share it.
            /// </summary>
            public List<Vertex> FindOrCreateVertices(IEnumerable<IPoint3D> pts, Change change)
            {
                var result = new List<Vertex>();
                foreach (IPoint3D p in pts)
                {
                    Vertex newV = FindOrCreateVertex(p, change);
                    result.Add(newV);
                }
                return result;
            }

            /// <summary>
            /// Reuses the first stored vertex within NodalTolerance of pt and creates one only when
            /// none is found.
            /// </summary>
            public Vertex FindOrCreateVertex(IPoint3D pt, Change change)
            {
                Vertex result = mVertices.FirstAt(pt, mCriteria.NodalTolerance);
                if (result == null)
                {
                    InternalAddVertex(pt, change, out result, out Vertex o);
                    Debugging.AssertCondition(change.ErrorMsg == null && result != null && o == null, "failed in FindOrCreateVertex");
                }
                return result;
            }

            /// <summary>
            /// Any vertex without an Area among its observers is recorded as removed in the change.
            /// </summary>
            private void CleanUpVertices(Change change)
            {
                foreach (Vertex v in mVertices)
                {
                    if (v.GetObservers().Where(obs => obs is Area).Count() == 0)
                    {
                        change.Remove(v);
                    }
                }
            }

            /// <summary>
            /// With persistent properties on and at least one area, copies the last area; otherwise
            /// a default Area. The name is the next generated one, and the boundary is a fixed
            /// triangle of new Vertex objects that are not added to the vertex store: center (0,
            /// 0), corners (-10, 0), (10, 0) and (5, 10).
            /// </summary>
            public Area NextAreaTemplate
            {
                get
                {
                    Area area;
                    if (!DefaultPersistantProperties.BoolValue)
                        area = PreferenceArea();
                    else
                    {
                        Area areaLast = mAreas.LastOrDefault();                        
                        if (areaLast == null)
                            area = PreferenceArea();
                        else
                        {
                            area = new Area(areaLast);
                        }
                    }

                    area.Name = mAreas.NextName();

                    area.PrivateProjectSetBoundary(new Vertex(0.0, 0.0, "center"), new List<Vertex>()
                    {
                        new Vertex(-10.0, 0.0, "v1"),
                        new Vertex(10.0, 0.0, "v2"),
                        new Vertex(5.0, 10.0, "v3")
                    });
                    return area;
                }
            }

            private static Area PreferenceArea()
            {
                return (new Area());
            }

            /// <summary>
            /// Rebuilds the overall boundary from every area and the current concrete.
            /// </summary>
            public void ResetBoundary()
            {
                mOverallBoundary.UpdateBoundary(Areas, Concrete);
            }

            public ModelBoundary OverallBoundary => mOverallBoundary;

            public Concrete Concrete => mConcrete;

            /// <summary>
            /// An invalid material leaves mConcrete unchanged and returns its message; null means
            /// the new material is in use.
            /// </summary>
            public string ChangeMaterial(Concrete newMaterial)
            {
                Debugging.AssertObject(newMaterial, "newMaterial sent to ChangeMaterial");

                string err = newMaterial.IsValid();
                if (err == null)
                    mConcrete = newMaterial;
                return err;
            }

            /// <summary>
            /// mAllCollections here holds areas then vertices, so an area error is reported before
            /// a vertex error.
            /// </summary>
            public string ValidateAll()
            {
                foreach (IModelCollection list in mAllCollections)
                {
                    string err = list.IsValid();
                    if (err != null)
                        return err;
                }
                return null;
            }

            public IEnumerable<IModelCollection> AllCollections => mAllCollections;

            #endregion Vertices

            #region Read\Write

            /// <summary>
            /// Marker, concrete, vertices, areas, marker; vertices are written before the areas
            /// that use them.
            /// </summary>
            public void Write(BinaryWriter stream)
            {
                stream.Write(20180730);

                //do the concrete material
                MaterialFactory.Write(stream, mConcrete);

                //do the vertices
                mVertices.Write(stream);

                //do the areas
                mAreas.Write(stream);              

                stream.Write(20180730);
            }

            /// <summary>
            /// Reads in Write's order. Streams with an older version also carry a steel material
            /// after the concrete, which is handed to project.LegacyReinforcement. The boundary is
            /// rebuilt at the end because it is not stored.
            /// </summary>
            public void Read(BinaryReader stream, ReadReference project)
            {
                int version = ReadFile.CheckVersion(stream, "VAModel", 20180730);

                //do the concrete material
                mConcrete = (Concrete)MaterialFactory.Read(stream);
                if (version < 20180730)
                    project.LegacyReinforcement = (Steel) MaterialFactory.Read(stream);

                //do the vertices
                mVertices.Read(stream, project);

                //do the areas
                mAreas.Read(stream, project);               

                ReadFile.DoubleCheckVersion(stream, version);

                ResetBoundary();
            }
            #endregion Read/Write

            #region Area Shape Helper

            /// <summary>
            /// Generates a rectangle boundary centered at <paramref name="center"/> with dimensions <paramref name="height"/> and <paramref name="width"/>.
            /// </summary>
            public void AddRectangleBoundary(IPoint3D center, double width, double height, Change change)
            {
                // Rejects non-positive sizes, then makes the corners counterclockwise from the
                // lower left, followed by a center vertex. Example: center (0, 0), width 12 and
                // height 20 give (-6, -10), (6, -10), (6, 10) and (-6, 10).
                if (width <= 0)
                {
                    change.ErrorMsg = "Rectangle width is not greater than zero";
                    return;
                }
                if (height <= 0)
                {
                    change.ErrorMsg = "Rectangle height is not greater than zero";
                    return;
                }

                var areaPts = new List<Point3D>()
                {
                    new Point3D(center.X - width / 2, center.Y - height / 2),
                    new Point3D(center.X + width / 2, center.Y - height / 2),
                    new Point3D(center.X + width / 2, center.Y + height / 2),
                    new Point3D(center.X - width / 2, center.Y + height / 2)
                };

                List<Vertex> areaBase = FindOrCreateVertices(areaPts, change);
                if (change.ErrorMsg != null)
                    return;

                Vertex centerPt = FindOrCreateVertex(center, change);
                if (change.ErrorMsg != null)
                    return;

                var newA = new Area(mAreas.NextName(), centerPt, Area.AreaType.Rectangle, areaBase);
                InternalAddArea(newA, change);
            }

            /// <summary>
            /// Generates a circular boundary centered at <paramref name="center"/> with radius <paramref name="radius"/>.
            /// </summary>
            public void AddCircleBoundary(IPoint3D center, double radius, Change change)
            {
                // The circle is defined by four vertices at 0, 90, 180 and 270 degrees plus its
                // center. Example: center (1, 1) and radius 2 give about (3, 1), (1, 3), (-1, 1)
                // and (1, -1), since cosine and sine of multiples of π/2 are not exact zeros in
                // floating point.
                if (radius <= 0)
                {
                    change.ErrorMsg = "Circle radius is not greater than zero";
                    return;
                }

                var areaPts = new List<Point3D>();

                double startAngle = 0;
                double incAngle = Math.PI / 2;
                for (int i = 0; i < 4; i++)
                {
                    areaPts.Add(new Point3D(center.X + radius * Math.Cos(startAngle), center.Y + radius * Math.Sin(startAngle)));

                    startAngle += incAngle;
                }

                List<Vertex> areaBase = FindOrCreateVertices(areaPts, change);
                if (change.ErrorMsg != null)
                    return;

                Vertex centerPt = FindOrCreateVertex(center, change);
                if (change.ErrorMsg != null)
                    return;

                var newA = new Area(mAreas.NextName(), centerPt, Area.AreaType.Circle, areaBase);
                InternalAddArea(newA, change);
            }

            /// <summary>
            /// Needs at least 2 sides and a positive radius. Corners start at angle and step by 2π
            /// / sides; example: 6 sides, radius 1 and angle 0 give (1, 0) first and then a corner
            /// every 60 degrees.
            /// </summary>
            public void AddEqualSidePolygonBoundary(IPoint3D center, double radius, int sides, double angle, Change change)
            {
                if (sides < 2)
                {
                    change.ErrorMsg = "Not enough sides for generation";
                    return;
                }

                if (radius <= 0)
                {
                    change.ErrorMsg = "Polygon radius is not greater than zero";
                    return;
                }

                var areaPts = new List<Point3D>();

                double startAngle = angle;
                double incAngle = 2 * Math.PI / sides;
                for (int i = 0; i < sides; i++)
                {
                    areaPts.Add(new Point3D(center.X + radius * Math.Cos(startAngle), center.Y + radius * Math.Sin(startAngle)));

                    startAngle += incAngle;
                }

                List<Vertex> areaBase = FindOrCreateVertices(areaPts, change);
                if (change.ErrorMsg != null)
                    return;

                Vertex centerPt = FindOrCreateVertex(center, change);
                if (change.ErrorMsg != null)
                    return;

                var newA = new Area(mAreas.NextName(), centerPt, Area.AreaType.EqualSidedPolygon, areaBase);
                InternalAddArea(newA, change);
            }

            /// <summary>
            /// Rejects a null shape or one without valid dimensions. The outline's corners become a
            /// CustomizedVertexList area whose center vertex is at the origin.
            /// </summary>
            public void AddParametricBoundary(BaseParametricShape shape, Change change)
            {
                if (shape == null || !shape.HasValidDimensions)
                {
                    change.ErrorMsg = "Invalid parametric shape.";
                    return;
                }

                var cornerPoints = shape.OutlinePolygon(0).CornerPoints;
                List<Vertex> areaBase = FindOrCreateVertices(cornerPoints, change);
                if (change.ErrorMsg != null)
                    return;

                Vertex centerPt = FindOrCreateVertex(Point3D.Origin, change);
                if (change.ErrorMsg != null)
                    return;

                var newA = new Area(mAreas.NextName(), centerPt, Area.AreaType.CustomizedVertexList, areaBase);
                InternalAddArea(newA, change);
            }

            #endregion

            #region Data Members

            private readonly VertexCollection mVertices;

            private readonly AreaCollection mAreas;
            private readonly IEnumerable<IModelCollection> mAllCollections;

            /// <summary>
            /// Supplies NodalTolerance for vertex lookup and merging.
            /// </summary>
            private readonly IModelCriteria mCriteria;
            private Concrete mConcrete;
            private readonly ModelBoundary mOverallBoundary;

            #endregion Data Members
        }

        #endregion Area Model

        #region Base Classes

        /// <summary>
        /// Adds SelectableChildren to ManagingCollection, returning the items through Skip(0) as a
        /// LINQ sequence over the collection rather than the collection object.
        /// </summary>
        private abstract class ModelCollection<T> : ManagingCollection<T>, IModelCollection
            where T : StructureObject, new()
        {
            public ModelCollection(string typeName)
                : base(typeName)
            {
            }

            public virtual IEnumerable<StructureObject> SelectableChildren => this.Skip(0);
        }

        private class VertexCollection : ModelCollection<Vertex>
        {
            private IModelCriteria mCriteria;

            public VertexCollection(IModelCriteria criteria)
                : base("Vertex")
            {
                Debugging.AssertObject(criteria, "criteria sent to VertexCollection");

                mCriteria = criteria;
            }

            /// <summary>
            /// Rejects a vertex within the nodal tolerance of another, so stored vertex positions
            /// stay distinct within that tolerance.
            /// </summary>
            protected override string Validate(Vertex iVert, Vertex jVert)
            {
                if (iVert.IsClose(jVert, mCriteria.NodalTolerance))
                    return "Vertex locations must be unique.";

                return null;
            }

            protected override string DefaultPrefix => "V";
        }

        #endregion
    }
}
