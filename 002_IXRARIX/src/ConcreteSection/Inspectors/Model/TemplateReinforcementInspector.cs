/*
 * Edits a template reinforcement in a single-object inspector and routes shape choices to dialogs.
 * A pending Template takes precedence over a SectionTemplate, and at most one of them is applied
 * per modification. The parametric and database dialogs build a new ReinforcementSection from the
 * chosen shape. The wrapper subclass hides the Location property.
 */
using IXRARIX.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.UI.Controls;
using IXRARIX.Data.Shapes;
using IXRARIX.ConcreteSection.Management.ViewModels;
using System.ComponentModel;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Inspectors.Model
{
	public class TemplateReinforcementInspector : SingleInspector
	{
		private UITemplateReinforcement mUIReinforcement;

		public TemplateReinforcementInspector( UITemplateReinforcement uiReinforcement )
			: base( uiReinforcement )
		{
			mUIReinforcement = uiReinforcement;
		}

		public override void OnObjectsModified()
		{
			// Template wins: when both are set, SectionTemplate is ignored.
			if( mUIReinforcement.Template != null )
            {
                mUIReinforcement.Update(mUIReinforcement.Template);
            }
            else if(mUIReinforcement.SectionTemplate != null)
            {
                mUIReinforcement.Update(mUIReinforcement.SectionTemplate);
            }

            base.OnObjectsModified();
		}

		public override void ShowDialog( string propertyName )
		{
			if( propertyName == "ParametricShape" )
			{
				// The dialog receives ParametricClone of the current section. A null result means
				// nothing was chosen.
				var shape = ParametricDialog.ShowShapeDialog( mUIReinforcement.WrappedReinforcement.Section.ParametricClone() );
				if( shape != null )
				{
					// An accepted shape is wrapped in a new section, applied, and modification
					// handling is run. The early return then skips the base dialog.
					mUIReinforcement.Update( new ReinforcementSection( shape ) );
					OnObjectsModified();
					return;
				}
			}
			else if( propertyName == "DatabaseShape" )
			{
				var shape = MainWindow.ShowReinforcementDB( mUIReinforcement.WrappedReinforcement.Section.DatabaseClone() );
				if ( shape != null )
				{
					mUIReinforcement.Update( new ReinforcementSection( shape ) );
					OnObjectsModified();
					return;
				}
			}

			// Reached for any other property name, and also when either dialog returns null.
			base.ShowDialog( propertyName );
		}
	}


	/// <summary>
	/// The Location property is always hidden for this wrapper. Every other property's visibility
	/// is left to UIReinforcement.
	/// </summary>
	[DisplayName( "Point Support" )]
	public class UITemplateReinforcement : UIReinforcement
	{
		public UITemplateReinforcement( Reinforcement p )
			: base( p )
		{
		}

		public override bool Visible(string propertyName, string categoryName)
		{
			if( propertyName == "Location" )
			{
				return false;
			}

			return base.Visible( propertyName, categoryName );
		}
	}
}
