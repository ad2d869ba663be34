using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media.Media3D;
using IXRARIX.Data.UI;
using IXRARIX.UI.Graphics;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model;
using static IXRARIX.ConcreteSection.Management.CS;
using ModelFilter = IXRARIX.ConcreteSection.Filters.ModelFilter;
using ResultCase = IXRARIX.ConcreteSection.Data.Results.ResultCase;

namespace IXRARIX.ConcreteSection.Graphics.Layers.Model
{
    /// <summary>
    /// A GraphicObjectLayer in which Model-specific GraphicObjectLayers are stored.
    /// </summary>
    public class ModelLayers : GraphicObjectLayer
    {
        /// <summary>
        /// A GraphicObjectLayer specifically for displaying Nodes.
        /// </summary>
        readonly NodeLayer mNodeLayer;

        /// <summary>
        /// A GraphicObjectLayer specifically for displaying Supports.
        /// </summary>
        readonly SupportLayer mSupportLayer;

        /// <summary>
        /// A GraphicObjectLayer specifically for displaying Areas.
        /// </summary>
        readonly AreaLayer mAreaLayer;

        /// <summary>
        /// A GraphicObjectLayer specifically for displaying Reinforcement.
        /// </summary>
        readonly ReinforcementLayer mReinforcementLayer;

        /// <summary>
        /// A GraphicObjectLayer specifically for displaying column lines.
        /// </summary>
        readonly ColumnLineLayer mColumnLineLayer;

        /// <summary>
        /// A GraphicObjectLayer for storing meshed plates
        /// </summary>
        public readonly GraphicObjectLayer MeshPlatesGroup;

        /// <summary>
        /// A GraphicObjectLayer specifically for displaying ServiceCase.
        /// </summary>
        private List<ServiceCaseLayer> mServiceCaseLayers;

        /// <summary>
        /// A MeshedPlateVisuals3D object for displaying MeshedPlateVisual3D 
        /// </summary> 
        private readonly MeshedPlateVisuals mMeshVisuals;

        /// <summary>
        /// When it is time to draw column lines, then do whatever is necessary.
        /// </summary>
        public Action DrawColumnLines;

        /// <summary>
        /// The model's layers, each shown in this one. Reinforcement and loads make their visuals
        /// here when first drawn; the mesh shows while the model filter shows it.
        /// </summary>
        public ModelLayers()
            : base("Model", null, ModelFilter.Filter)
        {
            mNodeLayer = new NodeLayer();
            mSupportLayer = new SupportLayer();
            mAreaLayer = new AreaLayer(this);
            mReinforcementLayer = new ReinforcementLayer();
            mColumnLineLayer = new ColumnLineLayer();
            foreach (GraphicObjectLayer layer in new GraphicObjectLayer[] { mNodeLayer, mSupportLayer, mAreaLayer, mReinforcementLayer, mColumnLineLayer })
            {
                AddChildLayer(layer);
                Children.Add(layer);
            }
            MeshPlatesGroup = new GraphicObjectLayer("Meshed Plates", this, ModelFilter.Filter, nameof(ModelFilter.ShowMesh));
            AddChildLayer(MeshPlatesGroup);
            MeshPlatesGroup.UpdateVisibility();
            mMeshVisuals = new MeshedPlateVisuals(null, MeshPlatesGroup);
            mServiceCaseLayers = new List<ServiceCaseLayer>();
            Reinforcement.GraphicsFactory = AddReinforcement;
            Load.GraphicsFactory = AddLoad;
            ColumnLines.GraphicsFactory = AddColumnLine;
            DrawColumnLines = DoDrawColumnLines;
        }

        /// <summary>
        /// Only a change to the visible service case with a non-null value is handled here, and it
        /// returns early so the base handler never sees it; a null visible case falls through to
        /// the base handler.
        /// </summary>
        protected override void visiblePropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(ModelFilter.VisibleServiceCase) && ModelFilter.Filter.VisibleServiceCase != null)
            {
                SetServiceCaseLayer(ModelFilter.Filter.VisibleServiceCase);
                return;
            }
            base.visiblePropertyChanged(sender, e);
        }

        /// <summary>
        /// Call Draw Visual for all meshed plates to create the visuals
        /// </summary>
        public void DrawMeshedPlates()
        {
            mMeshVisuals.DrawMeshedAndSlab();
        }

        public void DrawLoads()
        {
            foreach (Load load in Controller.Project.Loads)
            {
                if (load.Visual is BaseVisual3D visual)
                    visual.Update();
            }
        }

        /// <summary>
        /// All Meshed Plates and Meshed Plates generated Areas are removed
        /// </summary>
        public void DeleteMesh()
        {
            if (mMeshVisuals != null)
                mMeshVisuals.DeleteMesh();
        }

        /// <summary>
        /// Query and filter for all <see cref="ServiceCaseLayer"/>.
        /// </summary>
        /// <returns>An <see cref="IEnumerable{T}"/> of <see cref="ServiceCaseLayer"/>'s representing each loading condition.</returns>
        private IEnumerable<ServiceCaseLayer> QueryServiceCaseLayers()
        {
            // Returns an empty sequence before any child layer list exists, so callers can
            // enumerate without a null check.
            if (mAllChildLayers == null) return Enumerable.Empty<ServiceCaseLayer>();
            return 
                from child in mAllChildLayers
                select child as ServiceCaseLayer into l
                where l != null
                select l;
        }

        /// <summary>
        /// For a given service case, create a new ServiceCaseLayer for it and add all applicable loads to it.
        /// </summary>
        /// <param name="sc">The Service Case to display.</param>
        public void SetServiceCaseLayer(ServiceCase sc)
        {
            // Get the first ServiceCaseLayer with the specified ID.
            GraphicObjectLayer child = mAllChildLayers.FirstOrDefault(l => (l is ServiceCaseLayer) && ((ServiceCaseLayer) l).LoadCaseID == sc.ID);

            // If it doesn't exist or doesn't reference the most current layer, ...
            if (child == null || child.VisibleVisualObjects().Count == 0)
            {
                //If we already have a load layer in our layer list referencing this load case, use it, otherwise create a new one.
                child = mServiceCaseLayers.FirstOrDefault(lay => lay.LoadCaseID == sc.ID);
                // mServiceCaseLayers keeps layers after they leave mAllChildLayers, so a case
                // shown again reuses its layer instead of building a duplicate.
                if(child == null)
                {
                    child = new ServiceCaseLayer(sc, this);
                    mServiceCaseLayers.Add((ServiceCaseLayer)child);
                }
                AddChildLayer( child );
                foreach (Load ld in Controller.Project.Loads)
                {
                    // Only loads whose Parent is this same service case object are redrawn; loads
                    // of other cases keep their current visuals.
                    if (sc == ld.Parent)
                    {
                        ((ld.Visual as BaseVisual3D)).Update();
                    }
                }
            }

            // Runs even when an existing populated layer was found, so switching back to a known
            // case still moves it into or out of Children by its Visible flag.
            UpdateVisibilityOfAllLayers();
        }

        /// <summary>
        /// Gets the service case layer that is visible in the model filter
        /// </summary>
        private ServiceCaseLayer VisibleServiceCaseLayer
        {
            get
            {
                // Throws if the filter has no visible service case, because its ID is read without
                // a null check.
                foreach (Visual3D lay in mAllChildLayers)
                {
                    if (lay is ServiceCaseLayer)
                    {
                        ServiceCaseLayer loadLay = lay as ServiceCaseLayer;
                        if (loadLay.LoadCaseID == ModelFilter.Filter.VisibleServiceCase.ID)
                            return loadLay;
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// Given a Result and a set of Load Cases in the mAllChildLayers...
        ///     if the Result's Service Cases and the Load Case's Service Cases are the same object...
        ///        set the Load Case's Visual3D to the Result so it displays.
        /// </summary>
        /// <param name="resultCase">The results being displayed.</param>
        public void SetServiceCasesForResultsView(ResultCase resultCase)
        {
            if (resultCase == null)
                return;

            // First pass collects the cases the result depends on that already have a layer in
            // mAllChildLayers, so the second pass does not add them again.
            List<ServiceCase> scl = new List<ServiceCase>();
            foreach (var lay in mAllChildLayers)
            {
                if (lay is ServiceCaseLayer)
                {
                    var l = lay as ServiceCaseLayer;
                    var sc = Controller.Project.ServiceCases.FirstOrDefault(c => c.ID == l.LoadCaseID);
                    if (sc != null && resultCase.DependsOn(sc))
                    {
                        scl.Add(sc);
                    }
                }
            }

            List<ServiceCase> list = new List<ServiceCase>();
            foreach (var l in Controller.Project.Loads)
            {
                if (resultCase.DependsOn(l.Parent))
                {
                    // A case is added at most once per call: it is skipped if it already had a
                    // layer or was added earlier in this loop.
                    if (!scl.Contains(l.Parent) && !list.Any(lay => lay == l.Parent))
                    {
                        list.Add(l.Parent);
                        var lay = mServiceCaseLayers.FirstOrDefault(m => m.LoadCaseID == l.Parent.ID);
                        if (lay == null)
                        {
                            lay = new ServiceCaseLayer(l.Parent, this);
                            mServiceCaseLayers.Add(lay);
                        }
                        if (!mAllChildLayers.Contains(lay))
                        {
                            AddChildLayer( lay );
                        }
                    }

                    // Every load of a dependent case is updated, including loads whose case was
                    // skipped above because its layer already existed.
                    var loadVis = l.Visual as BaseVisual3D;
                    if (loadVis != null)
                    {
                        loadVis.Update();
                    }
                }
            }

            // Newly added layers only reach Children here, after all loads are updated.
            UpdateVisibilityOfAllLayers();
        }

        /// <summary>
        /// Goes througha all mAllChildLayers and makes sure the visible children are visualized in the GraphicObjectLayer.Children
        /// </summary>
        private void UpdateVisibilityOfAllLayers()
        {
            foreach (var child in mAllChildLayers)
            {
                if (child is ServiceCaseLayer)
                {
                    var cs = child as ServiceCaseLayer;
                    if (cs.Visible && !Children.Contains(cs))
                    {
                        Children.Add(cs);                    
                        // Materials are refreshed only when a layer newly enters Children, not for
                        // layers already shown.
                        cs.UpdateMaterials();
                    }
                    else if(!cs.Visible && Children.Contains(cs))
                    {
                        Children.Remove(cs);
                    }
                }
            }
        }
        
        /// <summary>
        /// Given a Load Case (ServiceCase), remove its child layer from mAllChildLayers.
        /// </summary>
        public void RemoveLoadCase(ServiceCase loadCase)
        {
            // Removes the layer only from mAllChildLayers; it stays in mServiceCaseLayers and in
            // Children until something else removes it.
            mAllChildLayers.RemoveAll(child => (child is ServiceCaseLayer) && (child as ServiceCaseLayer).LoadCaseID == loadCase.ID);
        }

        /// <summary>
        /// Returns the GraphicObjectLayer with the specific load case represented on it. 
        /// If it does not exist, it is created.
        /// </summary>
        /// <param name="p">The Load.</param>
        /// <returns>The GraphicObjectLayer with the specific load case represented on it.</returns>
        public GraphicObjectLayer GetServiceCaseLayer(Load p)
        {
            // Get the first ServiceCaseLayer with the specified ID.
            var lay = (ServiceCaseLayer)mAllChildLayers.FirstOrDefault(l => (l is ServiceCaseLayer) && ((ServiceCaseLayer)l).LoadCaseID == p.Parent.ID);

            // Does the specified service case layer exist?
            if (lay != null)
            {
                // Then get the load's specified layer.
                return lay.GetLoadLayer(p);
            }

            //This is a new loading case. 
            //If we already have a load layer in our layer list referencing this load case, use it, otherwise create a new one.
            lay = mServiceCaseLayers.FirstOrDefault(l => l.LoadCaseID == p.Parent.ID);
            // Same reuse rule as SetServiceCaseLayer: a cached layer for this case is re-added
            // rather than recreated.
            if (lay == null)
            {
                lay = new ServiceCaseLayer(p.Parent, this);
                mServiceCaseLayers.Add(lay);
            }

            // Adds the layer to mAllChildLayers without updating Children; its visibility is
            // applied on the next UpdateVisibilityOfAllLayers.
            AddChildLayer( lay );
            return lay.GetLoadLayer(p);
        }

        /// <summary>
        /// Adds a reinforcement to the reinforcement layer.
        /// </summary>
        /// <param name="nr">The new reinforcement.</param>
        private void AddReinforcement(Reinforcement nr)
        {
            // Create a new VisualObject3D for the specified rebar.
            nr.SetVisual( new ReinforcementVisual( nr, BaseVisual3D.VisualObjectType.MODEL_OBJECT, mReinforcementLayer ) );
        }

        /// <summary>
        /// The load's visual is placed in the load layer of its own service case, which is created
        /// on demand.
        /// </summary>
        private void AddLoad(Load nl)
        {
            // Create a new VisualObject3D for the specified Load.
            nl.SetVisual(new LoadVisual(nl, GetServiceCaseLayer(nl)));
        }

        private void AddColumnLine(ColumnLines cl)
        {
            cl.SetVisual( new ColumnLineVisual( cl, BaseVisual3D.VisualObjectType.MODEL_OBJECT, mColumnLineLayer ) );
        }

        /// <summary>
        /// Call the method to update the visual for all Visible ColumnLineVisual objects.
        /// </summary>
        private void DoDrawColumnLines()
        {
            // Redraws only the column line visuals currently visible in the column line layer, and
            // only when the project's column lines have a visual.
            if ((ColumnLineVisual)Controller.Project.ColumnLines.Visual != null)
            {
                var lines = mColumnLineLayer.VisibleVisualObjects();
                foreach (var clv in lines)
                {
                    clv.Update();
                }
               
            }
        }
    }
}
