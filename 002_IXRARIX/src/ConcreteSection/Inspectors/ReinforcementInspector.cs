/*
 * Inspects and edits the reinforcement objects that are currently selected in the open project.
 * TryConstruct wraps each selected Reinforcement in a UIReinforcement and builds an inspector only
 * when at least one exists; GetUIObjects repeats the same query. When edits finish,
 * OnObjectsModified sends the Controller either per-object template changes or one shared section,
 * then clears the templates on every wrapper. ShowDialog seeds a shape or steel dialog from the
 * first wrapped bar and applies the chosen result to all of them.
 */
using IXRARIX.ConcreteSection.Controls;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Inspectors.Load;
using IXRARIX.ConcreteSection.Inspectors.Model;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using IXRARIX.Data;
using IXRARIX.Data.Materials;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.UI.Controls;
using IXRARIX.UI.Dialogs.Materials;
using IXRARIX.UI.Inspector;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Inspectors
{
    using global::Inspectors;

    public class ReinforcementInspector : BaseInspector<UIReinforcement>
    {
        #region Factory

        /// <summary>
        /// A null return means no project is open or no reinforcement is selected.
        /// </summary>
        public static ReinforcementInspector TryConstruct()
        {
            var uiReinforcement = GetUIReinforcement();
            if (uiReinforcement.Any())
            {
                return new ReinforcementInspector(uiReinforcement);
            }

            return null;
        }

        private static IEnumerable<UIReinforcement> GetUIReinforcement()
        {
            if (Controller.IsProjectOpen)
            {
                // ToList takes a snapshot, so the returned wrappers stay the same even if the
                // selection changes later.
                return Controller.Project.Reinforcement.
                    Where(s => s.IsSelected).
                    Select(s => new UIReinforcement(s)).
                    ToList();
            }
            
            return Enumerable.Empty<UIReinforcement>();
        }

        #endregion Factory

        #region Constructor

        public ReinforcementInspector(IEnumerable<UIReinforcement> uiReinforcement)
            : base(uiReinforcement)
        {
        }

        #endregion Constructor

        #region Overrides

        protected override IEnumerable<UIReinforcement> GetUIObjects()
        {
            return GetUIReinforcement();
        }

        public override void OnObjectsModified()
        {
            // The pairs come from GetPair, which returns null for any wrapper without a Template.
            ModificationSet<Reinforcement> modifications = InspectorUtilites.CollectModifiedObjects<Reinforcement, UIReinforcement>(
                mObjects,
                GetPair);

            if (modifications.Count > 0)
            {
                Controller.ModifyReinforcement(modifications);
            }
            else
            {
                // When there are no template edits, fall back to section templates. The first
                // non-null SectionTemplate found is applied to every wrapper that has one. For
                // example, with three bars where only the second and third carry section
                // templates, the second bar's template is used for both and the first bar is left
                // out.
                ISection section = null;
                List<Reinforcement> reinforcements = new List<Reinforcement>();
                foreach (UIReinforcement reinforcement in mObjects)
                {
                    if (reinforcement.SectionTemplate != null)
                    {
                        if (section is null)
                        {
                            section = reinforcement.SectionTemplate;
                        }

                        reinforcements.Add(reinforcement.WrappedReinforcement);
                    }
                }

                if (section != null && reinforcements.Count > 0)
                {
                    Controller.ModifyReinforcement(reinforcements, section);
                }
            }

            // This runs after either branch has made its Controller call, so the templates are
            // cleared only once their values have been read.
            mObjects.ForEach(o => o.ClearTemplates());

            base.OnObjectsModified();
        }

        private ModificationPair<Reinforcement> GetPair(UIReinforcement reinforcement)
        {
            if (reinforcement != null && reinforcement.Template != null)
            {
                return new ModificationPair<Reinforcement>(
                    reinforcement.WrappedReinforcement,
                    reinforcement.Template);
            }

            return null;
        }

        protected override List<IXRARIXPropertyInfo> InspectorItems()
        {
            return base.InspectorItems();
        }

        public override void ShowDialog(string propertyName)
        {
            // Needs at least one wrapper in mObjects. The first bar's section or steel seeds the
            // dialog, but the value that comes back is applied to every selected bar.
            Reinforcement firstBar = mObjects[0].WrappedReinforcement;
            if (propertyName == "ParametricShape")
            {
                // A null result from the dialog leaves the bars unchanged.
                ISection newSize = ParametricDialog.ShowShapeDialog(firstBar.Section.ParametricClone());
                if (newSize != null)
                {
                    Controller.ModifyReinforcement(mObjects.Select(m => m.WrappedReinforcement), newSize);
                }
            }
            else if (propertyName == "DatabaseShape")
            {
                DB_Base newSize = MainWindow.ShowReinforcementDB(firstBar.Section.DatabaseClone());
                if (newSize != null)
                {
                    Controller.ModifyReinforcement(mObjects.Select(m => m.WrappedReinforcement), newSize);
                }
            }
            else if (propertyName == "Steel")
            {
                Steel newSteel = MaterialDialog.ShowSteel(firstBar.Steel) as Steel;
                if (newSteel != null)
                {
                    Controller.ModifyMaterial(mObjects.Select(m => m.WrappedReinforcement), newSteel);
                }
            }

            // The base call runs for every property name, including the three handled above.
            base.ShowDialog(propertyName);
        }

        protected override void RefreshInspectorLevelItems()
        {            
            base.RefreshInspectorLevelItems();
        }

        #endregion Overrides
    }
}
