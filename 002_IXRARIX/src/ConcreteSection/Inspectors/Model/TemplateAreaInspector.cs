/*
 * Shows a template area in a single-object inspector, with the location, mesh material,
 * information and boundary-size entries hidden. On modification it pushes any pending area
 * template and mesh template into the wrapper before the base handling runs.
 */
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using IXRARIX.Data;
using IXRARIX.UI.Inspector;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Inspectors.Model
{
	public class TemplateAreaInspector : SingleInspector
	{
		UIArea mUIArea;

		public TemplateAreaInspector( UIArea uiPlate )
			: base( uiPlate )
		{
			mUIArea = uiPlate;
		}

		protected override List<IXRARIXPropertyInfo> InspectorItems()
		{
			// Entries are removed by ID for mesh material and location, and by category for
			// information and boundary size.
			return base.InspectorItems().Where( i => i.ID != "MeshMaterial" && i.ID != "Location" && i.Category != "Information" && i.Category != "Boundary Size & Shape" ).ToList();
		}

		public override void OnObjectsModified()
		{
			// Each template is applied only when present, so an edit that touches only the mesh
			// leaves the area data alone.
			if( mUIArea.Template != null )
            {
                mUIArea.Update(mUIArea.Template);
            }
            if( mUIArea.MeshSettings.Template != null )
            {
                mUIArea.UpdateMesh( mUIArea.MeshSettings.Template );
            }

            base.OnObjectsModified();
		}
	}
}
