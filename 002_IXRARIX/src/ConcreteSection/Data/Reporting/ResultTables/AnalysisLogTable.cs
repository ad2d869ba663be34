using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Pipeline;
using IXRARIX.Data;
using IXRARIX.Data.Report;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using static IXRARIX.Core.Utility.MoreLinq;
using Reporting = IXRARIX.Core.Utility.Reporting;


namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
    public class AnalysisLogTable : BaseReportTable
    {
		public const string TitleString = "Analysis Log";


		public AnalysisLogTable() :
			base(TitleString, TableGroup.Results, false)
		{
			AddTableColumn(TitleString);
			ResetTableDefaults();

			ShowColumnHeaders = false;
		}

		// Used to show description in title bar of ConcreteSection reporting dialog.
		public override string Description => "Message log created during analysis.";

		public override ReportTable CloneDefault()
		{
			return new AnalysisLogTable();
		}

		public override Type DataType
		{
			get { return typeof(IReadOnlyProject); }
		}

		/// <summary>
		/// In test mode this returns as soon as it knows a row would exist, without adding any
		/// rows.
		/// </summary>
		protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
		{
			var hasResult = false;

			if (IsAvailableForProject(report.Project))
			{

				hasResult = true;
				if (testOnly)
				{
					return hasResult;
				}

				// The whole log goes into a single cell of a single row.
				var contents = Content(report.Project.AnalysisInfo);

				var row = AddRow(null);

				row.AddCell(0, contents);
			}

			return hasResult;
		}

		// We don't need to be too fancy here. We can simply add all the lines, one after the other.

		private static string Content(TaskInfo info)
		{
			var builder = new StringBuilder();

			foreach (var line in Heading(info))
			{
				builder.AppendLine(line);
			}

			builder.AppendLine();

			foreach (var line in Log(info))
			{
				builder.AppendLine(line);
			}

			return builder.ToString();
		}

		private static IEnumerable<string> Heading(TaskInfo info)
		{
			// An error takes precedence over warnings; a run with neither gets the success
			// heading.
			if (info.Error == null)
			{
				return info.HasWarning
					? WarningHeading(info)
					: SuccessHeading(info);
			}

			return ErrorHeading(info.Error);
		}

		private static IEnumerable<string> ErrorHeading(PipelineError error) =>
			cons(error.Heading, error.Details);

		private static IEnumerable<string> WarningHeading(TaskInfo info) =>
			cons("Analysis Finished with Warnings", info.Warnings);

		private static IEnumerable<string> SuccessHeading(TaskInfo info) =>
			"Analysis Succeeded.".SequenceOne();

		/// <summary>
		/// The log holds the latest entry first, so it is reversed to read in time order.
		/// </summary>
		private static IEnumerable<string> Log(TaskInfo info) =>
			cons("Log:", info.Log.Select(entry => entry.Text).Reverse()); // Reversed so that earliest log message comes first.

		// We only want to show this table if analysis has finished running.
		// This is detected by checking the value of the AnalysisInfo property.
		public override bool IsAvailableForProject(IReadOnlyProject project)
		{
			// A log is present only after analysis has run, so a null project, info or log hides
			// the table.
			return project?.AnalysisInfo?.Log != null;
		}
	}
}
