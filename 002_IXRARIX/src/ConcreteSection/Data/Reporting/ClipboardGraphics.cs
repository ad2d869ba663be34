/*
 * A graphic table that shows whatever image is on the system clipboard, so whether it is offered
 * depends on the clipboard at the moment of the check rather than on the project.
 */
using System.Windows;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	public class ClipboardGraphics : GraphicTable
	{
		public ClipboardGraphics() : this("Clipboard Graphics")
		{
		}

		public ClipboardGraphics(string name) : base(name)
		{
		}

		public override ReportTable CloneDefault()
		{
			// Passes the current title, so a renamed table keeps its name in the clone.
			return new ClipboardGraphics(Title);
		}

		public override string Description => "Displays the graphic image placed on the clipboard.";

		public override bool IsAvailableForProject(IReadOnlyProject project)
		{
			return Clipboard.ContainsImage();
		}
	}
}
