/*
 * Supplies the "Modify" entry of the inspector panel: a SelectionInspector whose name, category
 * and description are fixed strings, and whose sub-inspectors come from one shared list of factory
 * delegates.
 */
using System.Collections.Generic;
using IXRARIX.ConcreteSection.Controls;
using IXRARIX.ConcreteSection.Inspectors.Load;
using IXRARIX.ConcreteSection.Inspectors.Model;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Inspectors
{
    public class ModifyInspector : SelectionInspector
    {
        /// <summary>
        /// This list is static, so every instance shares it, and the factories appear here in a
        /// fixed order. ReinforcementInspector.TryConstruct returns null when no reinforcement is
        /// selected.
        /// </summary>
        private static IEnumerable<System.Func<BaseInspector>> mInspectorFactories = new List<System.Func<BaseInspector>>()
        {
            AreaInspector.TryConstruct,
            VertexInspector.TryConstruct,
            ReinforcementInspector.TryConstruct,
            NodeLoadInspector.TryConstruct,            
            ColumnLineInspector.TryConstruct,
            SettingsInspector.TryConstruct
        };

        public ModifyInspector()
        {
        }

        protected override string DisplayName => "Modify";

        protected override string Category => "Modify";

        protected override string Description => "Select a subset of the graphically selected objects you would like to modify in the Project Manager";

        protected override IEnumerable<System.Func<BaseInspector>> InspectorFactories => mInspectorFactories;
    }
}
