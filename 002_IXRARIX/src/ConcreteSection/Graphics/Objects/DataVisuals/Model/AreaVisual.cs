using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.UI.Graphics;
using IXRARIX.UI.Utilities;

namespace IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model
{
    /// <summary>
    /// The boundary of an area: in picture view a slab under the section plane in the concrete
    /// colour (a hole in the hole colour), in line view its edges. With snap points on, the points
    /// that split each edge evenly are marked, and a click in the model view snaps to them.
    /// </summary>
    public class AreaVisual : CSBaseVisual3D
    {
        #region Static Fields

        /// <summary>
        /// How far the slab of the picture view reaches under the section plane.
        /// </summary>
        private const double SLAB_DEPTH = 1.0;

        private static PreferenceData sAreaPreferences;
        private static PreferenceData sHolePreferences;

        private readonly Area mArea;

        #endregion

        #region Static Methods

        static AreaVisual()
        {
            BaseGraphics.PreferencesChangedEvent += (sender, args) => UpdateStaticObjects();
        }

        public static void UpdateStaticObjects()
        {
            Color area = ColorUtility.ToMediaColor(ProgramColors.ConcreteBoundaryColorPreference.ColorValue);
            Color hole = ColorUtility.ToMediaColor(ProgramColors.AreaHoleColorPreference.ColorValue);
            sAreaPreferences = new PreferenceData(1, new SolidColorBrush(area), new SolidColorBrush(area));
            sHolePreferences = new PreferenceData(1, new SolidColorBrush(hole), new SolidColorBrush(area));
        }

        #endregion

        #region Constructors

        public AreaVisual(Area a, GraphicObjectLayer myLayer) : base(a, VisualObjectType.MODEL_OBJECT, myLayer)
        {
            mArea = a;
            lineViewTransform = new VisualTransform(VisualTransform.ETTransformType.NONE);
            pictureViewTransform = lineViewTransform;
        }

        #endregion

        #region Accessors

        public Area Area => mArea;

        protected override PreferenceData Preferences
        {
            get
            {
                if (sAreaPreferences == null)
                {
                    UpdateStaticObjects();
                }
                return mArea.IsHole ? sHolePreferences : sAreaPreferences;
            }
        }

        public override List<GraphicText> Text
        {
            get
            {
                var lines = new List<string>();
                if (Filters.ModelFilter.Filter.ShowAreaName)
                {
                    lines.Add(mArea.Name);
                }
                if (Filters.ModelFilter.Filter.ShowAreaArea)
                {
                    lines.Add(Unit.ShowWithUnit(mArea.NetArea, ETUnit.AREA_SMALL_UNIT));
                }
                if (lines.Count == 0) return new List<GraphicText>();
                return new List<GraphicText>
                {
                    new GraphicText { Paragraph = lines.ToArray(), Location3D = mArea.Centroid.ToMediaPoint3D() }
                };
            }
        }

        public override string FlyOverText =>
            (mArea.IsHole ? "Hole: " : "Area: ") + mArea.Name + "\n" +
            " Area: " + Unit.ShowWithUnit(Math.Abs(mArea.NetArea), ETUnit.AREA_SMALL_UNIT);

        #endregion

        #region Public Methods

        /// <summary>
        /// Makes the corners and the points splitting each edge into the number of parts the
        /// model filter asks for the snap points; none while it asks for none.
        /// </summary>
        public override void UpdateSnapPoints()
        {
            CreateSnapPoints();
            int perEdge = (int)Filters.ModelFilter.Filter.AreaSnapPoints;
            if (perEdge > 0)
            {
                CreateSnapPoints(mArea.OutsideBoundary.CornerPoints.Select(p => p.ToMediaPoint3D()).ToList(), perEdge);
            }
        }

        #endregion

        #region Protected Methods

        protected override void RefreshGeometry()
        {
            var outline = new List<List<Point>>
            {
                mArea.OutsideBoundary.CornerPoints.Select(p => new Point(p.X, p.Y)).ToList()
            };

            pictureViewVisuals.Children.Clear();
            pictureViewObject = new GeometryModel3D(CreateExtrudedMeshGeometry(outline, new List<List<Point>>(), true, -SLAB_DEPTH), Material);
            pictureViewVisuals.Children.Add(pictureViewObject);

            lineViewVisuals.Children.Clear();
            MeshGeometry3D edges = null;
            double thickness = Preferences.PixelSize * PixelSize;
            var ring = outline[0];
            for (int i = 0; i < ring.Count; i++)
            {
                Point a = ring[i], b = ring[(i + 1) % ring.Count];
                MergeMeshGeometries(Line(new Point3D(a.X, a.Y, 0), new Point3D(b.X, b.Y, 0), thickness), ref edges);
            }
            lineViewPlane = new GeometryModel3D(edges ?? new MeshGeometry3D(), Material);
            lineViewVisuals.Children.Add(lineViewPlane);

            UpdateSnapPoints();
            base.RefreshGeometry();
        }

        #endregion
    }
}
