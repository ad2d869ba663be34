using System.Linq;
using System.Windows.Controls.Ribbon;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Sets up how the ribbon's groups shrink when the window narrows.
    /// </summary>
    public static class RibbonUtilities
    {
        /// <summary>
        /// Gives every group without size definitions four steps: large icons with labels, small
        /// icons with labels, small icons alone, and collapsed into one drop-down button.
        /// </summary>
        public static void SetupRibbonGroups(Ribbon ribbon)
        {
            foreach (var group in ribbon.Items.OfType<RibbonTab>().SelectMany(tab => tab.Items.OfType<RibbonGroup>()))
            {
                if (group.GroupSizeDefinitions.Count > 0)
                {
                    continue;
                }

                group.GroupSizeDefinitions.Add(SizeDefinition(group.Items.Count, RibbonImageSize.Large, true));
                group.GroupSizeDefinitions.Add(SizeDefinition(group.Items.Count, RibbonImageSize.Small, true));
                group.GroupSizeDefinitions.Add(SizeDefinition(group.Items.Count, RibbonImageSize.Small, false));
                group.GroupSizeDefinitions.Add(new RibbonGroupSizeDefinition { IsCollapsed = true });
            }
        }

        private static RibbonGroupSizeDefinition SizeDefinition(int controls, RibbonImageSize imageSize, bool labels)
        {
            var definition = new RibbonGroupSizeDefinition();
            for (int i = 0; i < controls; i++)
            {
                definition.ControlSizeDefinitions.Add(new RibbonControlSizeDefinition { ImageSize = imageSize, IsLabelVisible = labels });
            }
            return definition;
        }
    }
}
