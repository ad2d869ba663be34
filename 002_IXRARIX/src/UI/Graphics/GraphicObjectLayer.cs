using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Media.Media3D;
using IXRARIX.Data;

namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// A group of visuals in the 3D scene. A layer can hold child layers; a child layer is in its
    /// parent's Children (and so drawn) only while it is Visible, which a layer may tie to a
    /// boolean setting of a filter (e.g. "ShowLoads"): when the filter raises that setting's
    /// change, the layer enters or leaves its parent.
    /// </summary>
    public class GraphicObjectLayer : ModelVisual3D
    {
        #region Types

        /// <summary>
        /// How a visual is drawn: shaded faces or lines, opaque or see-through.
        /// </summary>
        public enum DrawingQualityType
        {
            PICTURE_VIEW_QUALITY,
            LINE_VIEW_QUALITY,
            TRANSPARENT_PICTURE_VIEW_QUALITY,
            TRANSPARENT_LINE_VIEW_QUALITY,
        }

        #endregion

        #region Private Data

        /// <summary>
        /// Every child layer known to this layer, shown or not.
        /// </summary>
        protected List<GraphicObjectLayer> mAllChildLayers = new List<GraphicObjectLayer>();

        private readonly INotifyPropertyChanged mFilter;
        private readonly string mVisibleProperty;
        private PropertyInfo mVisibleInfo;

        #endregion

        #region Constructors

        public GraphicObjectLayer()
        {
        }

        /// <param name="name">The layer's name.</param>
        /// <param name="parent">The layer it is shown in.</param>
        /// <param name="filter">The filter whose changes the layer hears.</param>
        /// <param name="visibleProperty">The filter's boolean setting that shows the layer, or null.</param>
        public GraphicObjectLayer(string name, GraphicObjectLayer parent, INotifyPropertyChanged filter = null, string visibleProperty = null)
        {
            Name = name;
            Parent = parent;
            mFilter = filter;
            mVisibleProperty = visibleProperty;
            if (mFilter != null)
            {
                mFilter.PropertyChanged += visiblePropertyChanged;
            }
        }

        #endregion

        #region Accessors

        public string Name { get; }

        /// <summary>
        /// The layer this one is shown in, or null for a top layer.
        /// </summary>
        public GraphicObjectLayer Parent { get; }

        /// <summary>
        /// Whether the layer is to be shown: the filter's setting, when one is named; else true.
        /// </summary>
        public virtual bool Visible
        {
            get
            {
                if (mFilter == null || mVisibleProperty == null) return true;
                if (mVisibleInfo == null)
                {
                    mVisibleInfo = mFilter.GetType().GetProperty(mVisibleProperty);
                }
                return mVisibleInfo?.GetValue(mFilter) is bool shown ? shown : true;
            }
        }

        #endregion

        #region Public Methods

        public void AddChildLayer(GraphicObjectLayer layer)
        {
            mAllChildLayers.Add(layer);
        }

        /// <summary>
        /// Puts the layer in its parent's Children when Visible and takes it out when not.
        /// </summary>
        public void UpdateVisibility()
        {
            if (Parent == null) return;
            bool shown = Parent.Children.Contains(this);
            if (Visible && !shown)
            {
                Parent.Children.Add(this);
            }
            else if (!Visible && shown)
            {
                Parent.Children.Remove(this);
            }
        }

        /// <summary>
        /// The visuals drawn in this layer and in its child layers that are shown.
        /// </summary>
        public List<BaseVisual3D> VisibleVisualObjects()
        {
            var list = new List<BaseVisual3D>();
            foreach (Visual3D child in Children)
            {
                if (child is BaseVisual3D visual)
                {
                    list.Add(visual);
                }
                else if (child is GraphicObjectLayer layer)
                {
                    list.AddRange(layer.VisibleVisualObjects());
                }
            }
            return list;
        }

        /// <summary>
        /// The box, in the axes changeOfBasis turns the model into, round the shown visuals whose
        /// objects pass visible. False when there is none.
        /// </summary>
        public bool GetVisibleExtents(Transform3D changeOfBasis, Func<IBaseData, bool> visible, out Point3D start, out Point3D end)
        {
            Rect3D all = Rect3D.Empty;
            foreach (var visual in VisibleVisualObjects().Where(v => v.DataObject == null || visible(v.DataObject)))
            {
                Rect3D bounds = visual.Bounds;
                if (!bounds.IsEmpty)
                {
                    all.Union(changeOfBasis.TransformBounds(bounds));
                }
            }
            start = all.IsEmpty ? new Point3D() : all.Location;
            end = all.IsEmpty ? new Point3D() : new Point3D(all.X + all.SizeX, all.Y + all.SizeY, all.Z + all.SizeZ);
            return !all.IsEmpty;
        }

        /// <summary>
        /// The objects of the shown visuals a box on the screen takes: those wholly inside it, or,
        /// when touching (a box dragged from right to left), those it touches. worldToScreen
        /// takes model points to the screen.
        /// </summary>
        public void GetInsideObjects(Matrix3D worldToScreen, bool touching, Rect box, out List<BaseData> list)
        {
            list = new List<BaseData>();
            foreach (var visual in VisibleVisualObjects().Where(v => v.DataObject != null))
            {
                Rect3D bounds = visual.Bounds;
                if (bounds.IsEmpty) continue;
                Rect rect = Rect.Empty;
                foreach (double x in new[] { bounds.X, bounds.X + bounds.SizeX })
                    foreach (double y in new[] { bounds.Y, bounds.Y + bounds.SizeY })
                        foreach (double z in new[] { bounds.Z, bounds.Z + bounds.SizeZ })
                        {
                            Point3D p = worldToScreen.Transform(new Point3D(x, y, z));
                            rect.Union(new Point(p.X, p.Y));
                        }
                if (touching ? box.IntersectsWith(rect) : box.Contains(rect))
                {
                    list.Add(visual.DataObject);
                }
            }
        }

        /// <summary>
        /// Gives every shown visual its material again (after a colour or mode change).
        /// </summary>
        public void UpdateMaterials()
        {
            foreach (var visual in VisibleVisualObjects())
            {
                visual.SetMaterial();
            }
        }

        /// <summary>
        /// Takes every visual of this layer and its child layers out of the scene.
        /// </summary>
        public void RemoveAllVisuals()
        {
            foreach (var layer in mAllChildLayers)
            {
                layer.RemoveAllVisuals();
            }
            foreach (var visual in Children.OfType<BaseVisual3D>().ToList())
            {
                visual.RemoveVisual();
            }
            foreach (var layer in Children.OfType<GraphicObjectLayer>().ToList())
            {
                layer.RemoveAllVisuals();
            }
        }

        public void UnsubscribeAllHandlers()
        {
            if (mFilter != null)
            {
                mFilter.PropertyChanged -= visiblePropertyChanged;
            }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Hears the filter: a change of the setting the layer is tied to shows or hides it.
        /// </summary>
        protected virtual void visiblePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (mVisibleProperty != null && e.PropertyName == mVisibleProperty)
            {
                UpdateVisibility();
            }
        }

        #endregion
    }
}
