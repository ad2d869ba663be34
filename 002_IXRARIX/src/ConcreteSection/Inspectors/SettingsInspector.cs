/*
 * Shows the open project's criteria as one settings object. Its HandleChange replaces the base
 * logic: it rebuilds whenever the wrapped criteria instance is no longer the project's current
 * one, and refreshes only on data or unit changes. ShowDialog opens the concrete material dialog,
 * a notes popup, or a shared stress-strain picture window, depending on the property name.
 */
using IXRARIX.ConcreteSection.Management.ViewModels;
using IXRARIX.UI.Controls;
using System;
using System.Linq;
using System.Collections.Generic;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.UI.Inspector;
using IXRARIX.Data.Materials;
using IXRARIX.UI.Dialogs.Materials;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.UI.Dialogs;
using System.Windows;

namespace IXRARIX.ConcreteSection.Inspectors
{
	using global::Inspectors;

	public class SettingsInspector : BaseInspector<UIProjectSettings>
	{
		/// <summary>
		/// Static, so all instances share one window; it is created on first use and reused
		/// afterwards.
		/// </summary>
		private static PictureWindow mStressStrainWindow;

		/// <summary>
		/// Returns null when no project is open.
		/// </summary>
		public static SettingsInspector TryConstruct()
		{
			if ( CS.Controller.IsProjectOpen )
			{
				return new SettingsInspector( new UIProjectSettings( CS.Controller.Project.Criteria ) );
			}
			return null;
		}

		public SettingsInspector( UIProjectSettings settings )
			: base( settings )
		{
		}

		protected override IEnumerable<UIProjectSettings> GetUIObjects()
		{
			if ( CS.Controller.IsProjectOpen )
			{
				var settings = new UIProjectSettings( CS.Controller.Project.Criteria );
				return new[] { settings };
			}
			return Enumerable.Empty<UIProjectSettings>();
		}

        /// <summary>
        /// Reads mObjects[0] and CS.Controller.Project directly, so it relies on the list being
        /// non-empty and a project being open.
        /// </summary>
        public override bool HandleChange(Data.Change change)
        {
            // check if the project has been changed and make sure we're editing the correct criteria
            if ( mObjects[0].WrappedCriteria != CS.Controller.Project.Criteria )
            {
                return ResetObjects();
            }
            // handle changes to the model, see if we need to update our panel
            if ( change.Type == Data.ChangeType.Data || change.Type == Data.ChangeType.Units )
            {
				Refresh();
			}
            return true;
		}

		public override void ShowDialog(string propertyName)
		{
			if( propertyName == nameof(UIProjectSettings.Material) )
			{
				// The as cast turns a cancelled dialog or a non-Concrete result into null, and in
				// that case the material stays unchanged.
				Concrete testMaterial = MaterialDialog.ShowConcrete( CS.Controller.Project.Model.Concrete ) as Concrete;
				if( testMaterial != null )
				{
					CS.Controller.ChangeMaterial( testMaterial );
				}
			}
			if( propertyName == nameof( UIProjectSettings.ProjectNotes ) )
			{
				ModifyInspector i = ( Application.Current.MainWindow as MainWindow ).ProjectManager.mModifyControl;
				// The popup is declared before it is built so the callback can read its Text; the
				// null check covers the callback running before the assignment.
				MultilinePopup popup = null;
				popup = new MultilinePopup( i, new Size( 200, 40 ), CS.Controller.Project.Criteria.ProjectNotes, ( s, args ) =>
					{
						//Take note change and refresh
						if( popup != null )
						{
							var settings = mObjects.FirstOrDefault( ui => ui != null );
							if( settings != null )
							{
								settings.ProjectNotes = popup.Text;
								// The objects are rebuilt after the notes are written, so the
								// panel shows the criteria as they stand after the change.
								ResetObjects();
							}
						}
					} );
			}
			if (propertyName == nameof(UIProjectSettings.StressStrainDefinitions))
            {
				if (mStressStrainWindow == null)
                {
					GetPictureWindow();

				}
				mStressStrainWindow.Launch();
            }

			// The base dialog runs for every property name, including the ones handled above.
			base.ShowDialog( propertyName );
		}

		private static void GetPictureWindow()
		{
			mStressStrainWindow = new PictureWindow( "pack://application:,,,/IXRARIX.ConcreteSection;component/Resources/ConcStressStrain.png", 400, "Concrete Stress-Strain Model", Application.Current.MainWindow );
		}

    }
}
