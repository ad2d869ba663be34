/*
 * Graphic tables for the interaction diagrams, one concrete class per diagram type. The abstract
 * base stores the type and offers the table only when the project holds a diagram of that type.
 * Each subclass fixes its title and type, and clones to a new default instance of itself.
 */
using System;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	public abstract class MomentInteraction : GraphicTable
	{
		/// <summary>
		/// The diagram kind this table shows; it is set once by the subclass constructor.
		/// </summary>
		private readonly DiagramType mType;

		protected MomentInteraction(string title, DiagramType type) : base(title)
		{
			mType = type;
		}

		public override string Description => "A graphic of the interaction diagram with labeled demand points";

		public override bool IsAvailableForProject(IReadOnlyProject project)
		{
			// A null diagram list counts as unavailable instead of throwing, e.g. a project with
			// only MomentX diagrams offers MomentXInteraction alone.
			return project.InteractionDiagrams != null && project.InteractionDiagrams.Any(id => id.Type == mType);
		}
	}

	public class MomentXInteraction : MomentInteraction
	{
		public MomentXInteraction() : base("Moment-X Interaction Diagram", DiagramType.MomentX)
		{
		}

		public override ReportTable CloneDefault()
		{
			return new MomentXInteraction();
		}
	}

	public class MomentYInteraction : MomentInteraction
	{
		public MomentYInteraction() : base("Moment-Y Interaction Diagram", DiagramType.MomentY)
		{
		}

		public override ReportTable CloneDefault()
		{
			return new MomentYInteraction();
		}
	}

	public class BendingInteraction : MomentInteraction
	{
		public BendingInteraction() : base("Bending Interaction Diagram", DiagramType.Bending)
		{
		}

		public override ReportTable CloneDefault()
		{
			return new BendingInteraction();
		}
	}

	public class SurfaceInteraction : MomentInteraction
	{
		public SurfaceInteraction() : base("Surface Interaction Diagram", DiagramType.Surface)
		{
		}

		public override ReportTable CloneDefault()
		{
			return new SurfaceInteraction();
		}
	}
}
