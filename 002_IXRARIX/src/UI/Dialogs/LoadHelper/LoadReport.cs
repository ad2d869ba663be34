/*
 * Plain data for a titled report whose lines carry text, a bold flag and a space count.
 */
using System.Collections.Generic;

namespace IXRARIX.UI.Dialogs.LoadHelper
{
    public class ReportLine
    {
        public string Text;
        public bool Bold;
        public int Spaces;
    }

    public class LoadReport
    {
        public string Title;
        public List<ReportLine> Loads;
    }
}
