using System.Collections.Generic;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Data.Load;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	/// <summary>
	/// What the tables read from a report of this program: its project, and the cases and objects
	/// of it that pass the report's filters.
	/// </summary>
	public interface IProgramTextReport : ITextReport
	{
		IReadOnlyProject Project { get; }

		bool HasFilters { get; }

		IEnumerable<ServiceCase> ServiceCases { get; }

		IEnumerable<FactoredCombination> FactoredCombinations { get; }

		IReadOnlyList<ResultCase> ResultCases { get; }

		bool ShowResultCase(string resultCaseName);

		string GetResultCaseID(ResultCase rc);

		IEnumerable<Area> Areas { get; }

		IEnumerable<Reinforcement> Reinforcement { get; }

		IEnumerable<Vertex> Vertices { get; }
	}
}
