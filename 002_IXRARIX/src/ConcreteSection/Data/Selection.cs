using System.Collections.Generic;
using System.Linq;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// The selection rules of the project. A click picks one object: alone, added with Shift, or
    /// toggled with Ctrl; a click on nothing clears the selection. Every object whose state changes
    /// is listed as modified in a Selection change. Objects that pass their selection on to another
    /// object (results select their model object) are not listed as selected themselves.
    /// </summary>
    public static class Selection
    {
        public static IEnumerable<BaseData> SelectedItems(IEnumerable<BaseData> all)
            => all.Where(o => o.IsSelected && !o.DefersSelection).ToList();

        public static Change UnselectAllData(IEnumerable<BaseData> all)
        {
            var change = new Change(ChangeType.Selection);
            foreach (var o in SelectedItems(all))
                Apply(o, SelectAction.Unselect, change);
            return change;
        }

        public static Change InvertSelection(IEnumerable<BaseData> all)
        {
            var change = new Change(ChangeType.Selection);
            foreach (var o in all.Where(o => !o.DefersSelection).ToList())
                Apply(o, SelectAction.Toggle, change);
            return change;
        }

        public static Change ChangeSelection(IEnumerable<BaseData> all, BaseData item, bool isCtrlKeyDown, bool isShiftKeyDown)
        {
            if (isCtrlKeyDown || isShiftKeyDown)
            {
                var change = new Change(ChangeType.Selection);
                if (item != null)
                    Apply(item, isCtrlKeyDown ? SelectAction.Toggle : SelectAction.Select, change);
                return change;
            }

            return SelectOnly(all, item == null ? Enumerable.Empty<BaseData>() : new[] { item });
        }

        /// <summary>
        /// With Ctrl each object of the list is toggled; otherwise the list becomes the selection.
        /// </summary>
        public static Change ChangeSelection(IEnumerable<BaseData> all, IEnumerable<BaseData> itemList, bool isCtrlKeyDown)
        {
            if (!isCtrlKeyDown)
                return SelectOnly(all, itemList);

            var change = new Change(ChangeType.Selection);
            foreach (var o in itemList.ToList())
                Apply(o, SelectAction.Toggle, change);
            return change;
        }

        private static Change SelectOnly(IEnumerable<BaseData> all, IEnumerable<BaseData> items)
        {
            var wanted = items.ToList();
            var change = new Change(ChangeType.Selection);
            foreach (var o in SelectedItems(all).Where(o => !wanted.Contains(o)))
                Apply(o, SelectAction.Unselect, change);
            foreach (var o in wanted)
                Apply(o, SelectAction.Select, change);
            return change;
        }

        private static void Apply(BaseData o, SelectAction action, Change change)
        {
            bool was = o.IsSelected;
            o.PrivateProjectSelect(action);
            if (o.IsSelected != was)
                change.Modify(o);
        }
    }
}
