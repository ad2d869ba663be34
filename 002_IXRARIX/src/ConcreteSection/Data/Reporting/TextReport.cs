using System;
using System.Collections.Generic;
using System.Linq;

using IXRARIX.Core.Utility;
using IXRARIX.Data.Report;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Data.Load;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Data.Materials;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	/// <summary>
	/// The Report class that is used for Concrete Section.
	/// </summary>
	public class TextReport : BaseTextReport, IProgramTextReport
	{
		private List<IReportTable> mReportedTables;
		private readonly IReadOnlyProject mProject;

		/// <summary>
		/// Builds a full system report with every filter type registered at its default setting;
		/// nothing is preselected or added.
		/// </summary>
		public TextReport(IReadOnlyProject project, ReportStatus status = ReportStatus.SystemReport)
			: base(status)
		{
			mProject = project;
			SetupFilters();
		}

		/// <summary>
		/// Copies the layout of an existing report. A project is required only when the status is
		/// neither customer style nor IXRARIX style, so style-only reports may pass no project.
		/// </summary>
		public TextReport(IReadOnlyProject project, ReportStatus status, ITextReport style)
			: base(status)
		{
			Debugging.AssertObject(style, "must not be null");
			if (status != ReportStatus.CustomerStyle && status != ReportStatus.IXRARIXStyle)
			{
				Debugging.AssertObject(project, "project must be defined"); 
			}

			mProject = project;
			SetupFilters();
			CopyStyle(style);
		}

		/// <summary>
		/// Report for one service case and the current selection: only that case and the non-result
		/// tables for the selected item types are shown.
		/// </summary>
		public TextReport(IReadOnlyProject project, ServiceCase lc, IEnumerable<IXRARIX.Data.IBaseData> selectedModelItems)
			: base(ReportStatus.SystemReport)
		{
			Debugging.CheckCondition(lc != null);
			mProject = project;

			// Filters must exist before the single-case filter and the selection filters are set
			// on them below.
			SetupFilters();

			SetSingleLoadCaseFilter(lc?.Name);

			AddTablesForTypes(selectedModelItems);
		}

		/// <summary>
		/// Report for one result case: only that case and its primary result tables are shown.
		/// </summary>
		public TextReport(IReadOnlyProject project, ResultCase rc)
			: base(ReportStatus.SystemReport)
		{
			Debugging.CheckCondition(rc != null);
			mProject = project;

			SetupFilters();

			SetSingleResultCaseFilter(rc?.FullName);

			AddResultTables();
		}

		/// <summary>
		/// Runs the report first so each table's generated rows and sub-tables are current before
		/// they are gathered.
		/// </summary>
		public IReadOnlyList<IReportTable> GetGeneratedReportTables()
		{
			GenerateReport();

			SetupReportedTables();
			return mReportedTables;
		}

		/// <summary>
		/// Flattens the included tables: a table with sub-tables contributes those instead of
		/// itself, and a table without rows is dropped.
		/// </summary>
		private void SetupReportedTables()
		{
			mReportedTables = new List<IReportTable>();

			foreach (var table in IncludedTables)
			{
				if (table.HasSubTables)
				{
					foreach (var t in table.SubTables)
					{
						mReportedTables.Add(t);
					}
				}
				else if (table.HaveGeneratedRows)
				{
					mReportedTables.Add(table);
				}
			}
		}

		/// <summary>
		/// Registers one filter per reportable type; the table-adding code below looks filters up
		/// by type and skips types with none.
		/// </summary>
		private void SetupFilters()
		{
			foreach (Type filterType in ReportTypeDefinitions.FilterTypes)
			{
				mFilters.Add(filterType, new ModelFilter());
			}
		}

		/// <summary>
		/// Adds all (non-result) tables for the passed in types.
		/// Also, updates filters for these types such that
		/// these types, and only these types, will show up when the report runs.
		/// </summary>
		private void AddTablesForTypes(IEnumerable<IXRARIX.Data.IBaseData> items)
		{
			// Each item type is handled once, so many selected items of one type add its tables
			// only once.
			List<Type> addedTypes = new List<Type>();

			foreach (var item in items)
			{
				Type type = item.GetType();
				if (!addedTypes.Contains(type))
				{
					addedTypes.Add(type);

					foreach (var table in AvailableTables)
					{
						if (table.DataType == type && table.WouldGenerateRows(this) &&
							table.Group != TableGroup.Results &&
							table.Group != TableGroup.Design)
						{
							AddTable(table);

							// Switching the filter to selected-only limits the table to the chosen
							// items; types without a registered filter show all their items.
							if (mFilters.ContainsKey(type))
							{
								mFilters[type].FilterSetting = ModelObjectFilter.ShowSelected;
							}
						}
					}
				}
			}
		}

		private void AddResultTables()
		{
			// Sorted in descending order with the comparer below, so tables whose data type is
			// Member come before all others.
			var tables = AvailableTables
				.Where(table => table.WouldGenerateRows(this) &&
							table.Group == TableGroup.Results &&
							table.IsPrimary)
				.OrderByDescending(t => t.DataType, ResultTableComparer.Instance);

			foreach (var table in tables)
			{
				AddTable(table);
			}
		}

		public IReadOnlyProject Project => mProject;

		public Concrete Concrete => Project.Model.Concrete;

		#region IProgramTextReport

		public bool HasFilters
		{
			get
			{
				return mServiceCaseNameFilter.Any() ||
					   mResultCaseNameFilterList.Any() ||
					   HasSelectionFilter;
			}
		}

		/// <summary>
		/// Empty service cases are left out, as are those hidden by the load case filter.
		/// </summary>
		public IEnumerable<ServiceCase> ServiceCases =>
			Project.LoadManager.ServiceCases
				   .Where(sc => !sc.IsEmpty)
				   .Where(sc => ShowServiceCase(sc.Name))
				   .ToList();

		public IEnumerable<FactoredCombination> FactoredCombinations =>
			Project.LoadManager.FactoredCombinations.ToList();

		public IReadOnlyList<ResultCase> ResultCases =>
			Project.Results.Where(rc => ShowResultCase(rc.FullName)).ToList();

		/// <summary>
		/// Looks up the filtered result cases by tag; each call rebuilds that list.
		/// </summary>
		public bool ShowResultCase(int tag)
		{
			return ResultCases.Any(r => r.Tag == tag);
		}

		public string GetResultCaseID(ResultCase rc)
		{
			return rc.Tag.ToString();
		}

		public IEnumerable<Area> Areas => FilteredObjects(Project.Areas);

		public IEnumerable<Reinforcement> Reinforcement => FilteredObjects(Project.Reinforcement);

		public IEnumerable<Vertex> Vertices => FilteredObjects(Project.Vertices);

		#endregion

		#region IC3TextReport

		bool IProgramTextReport.ShowResultCase(string resultCaseName)
		{
			return ShowResultCase(resultCaseName);
		}

		#endregion

		#region Private classes

		/// <summary>
		/// Used to order the result tables that are directly specified.
		/// These should not be in the same order as that they appear in AvailableTables.
		/// </summary>
		private class ResultTableComparer : IComparer<Type>
		{
			public static ResultTableComparer Instance { get; } = new ResultTableComparer();

			public int Compare(Type x, Type y)
			{
				return InternalCompare(x, y);
			}

			/// <summary>
			/// Any two different non-null types other than Member compare as -1 both ways, so their
			/// relative order is not consistent and depends on the sort.
			/// </summary>
			static int InternalCompare(Type x, Type y)
			{
				// If both are the same type, then they are the same.
				if (x == y)
					return 0;

				// If x is None and y is not, then y is greater.
				if (x == null)
					return -1;

				// If y is None and x is not, then y is less.
				if (y == null)
					return 1;

				// Not clear from logic, but if it gets here, you have two different values.
				if (x == typeof(IReadOnlyProject) && y == typeof(IReadOnlyProject))
					return 0;

				if (x == typeof(IReadOnlyProject))
					return 1;

				return -1;
			}
		}

		#endregion
	}
}
