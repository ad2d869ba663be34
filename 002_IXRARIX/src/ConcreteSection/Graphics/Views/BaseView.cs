using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.Data;
using IXRARIX.UI.Graphics;

namespace IXRARIX.ConcreteSection.Graphics.Views
{
    /// <summary>
    /// A tab that shows the one shared 3D viewport: the model view and the result view each adopt
    /// it while their tab is active and release it when another tab is chosen. The view decides
    /// what a click, a zoom box, Escape and the context menu do.
    /// </summary>
    public abstract class BaseView : UserControl
    {
        private BaseGraphics mViewport;

        /// <summary>
        /// The viewport this view shows when it adopts it.
        /// </summary>
        public void SetView(BaseGraphics viewport)
        {
            mViewport = viewport;
        }

        protected BaseGraphics Viewport => mViewport;

        /// <summary>
        /// Takes the viewport from the view that shows it now and shows it here.
        /// </summary>
        public void AdoptView()
        {
            if (mViewport == null || ReferenceEquals(Content, mViewport))
                return;
            if (mViewport.Parent is ContentControl holder)
                holder.Content = null;
            Content = mViewport;
        }

        /// <summary>
        /// Lets go of the viewport so another view can adopt it.
        /// </summary>
        public void ReleaseView()
        {
            if (ReferenceEquals(Content, mViewport))
                Content = null;
        }

        public abstract void OnChange(Change change);

        public abstract void ZoomToObject(BaseData dataItem);

        public abstract void StartZoomBox();

        /// <summary>
        /// Ends what the mouse was doing (drawing, dragging, a zoom box).
        /// </summary>
        public abstract void Escape();

        /// <summary>
        /// The items of the view's context menu, or null for none.
        /// </summary>
        public abstract IEnumerable<FrameworkElement> GetContextMenu { get; }
    }
}
