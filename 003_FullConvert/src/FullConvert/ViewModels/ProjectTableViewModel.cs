/*
 * Wraps one table's replication settings for display and keeps the two in step: the constructor
 * copies settings from the TableReplicationConfig into bindable properties, and later changes to
 * Selected are written back to it. Each change to Selected also re-validates the table and, unless
 * suspended, the caller's whole project. The three Rebuild methods take status or statistics
 * objects and turn them into display values: times, amounts with units, counts and chart data.
 * Every property setter goes through SetAndNotify, so reactive subscriptions fire only when a
 * value really changes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reactive.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using DynamicData.Binding;
using ReactiveUI;
using Util;
using Util.Extensions;
using Helper = Util.Helper;

namespace FullConvert.ViewModels;

public class ProjectTableViewModel : NotifyingModel
{
	public ProjectTableViewModel(
		TableReplicationConfig table,
		IViewModel caller)
	{
		// ProjectType is get-only and set once here, so the replication-only visibility
		// subscriptions below are either wired for the object's whole lifetime or never.
		ProjectType = caller.ProjectType;

		Caller = caller;
		Table = table;
		Selected = Table.GetIsSelected();
		Name = Table.Name;
		// Lowercased with the invariant culture, so the result does not depend on the user's
		// locale; it is computed once and not refreshed if Name is later reassigned.
		NameLowercased = Table.Name.ToString().ToLowerInvariant();
		TargetName = Table.TargetName;
		ManuallyMapped = Table.ManuallyMapped;
		SourceComparisonKeyColumns = Table.GetComparisonKey();
		UsingCustomComparisonKey = Table.UsingCustomComparisonKey;

		// True when at least one column is deselected; a table with no columns gives false.
		PartiallySelectedColumns = Table.GetColumns().Any(x => x.Selected == false);
		// Either side having a filter clause is enough to flag a custom where.
		UsingCustomWhere = Table.SourceWhereClause.HasContent() || Table.TargetWhereClause.HasContent();

		// WhenAnyValue emits the current pair on subscription, so SelectedAndInvalid is correct
		// from construction. Example: Selected true with MappingValid false gives true;
		// deselecting gives false, because Validate then resets MappingValid to true.
		this.WhenAnyValue(
				x => x.Selected,
				x => x.MappingValid,
				(selected, valid) =>
					selected && valid == false
			)
			.Subscribe(x => SelectedAndInvalid = x);

		// For other project types the four visibilities keep their Collapsed default.
		if (ProjectType is Util.ReplicationProjectType.Replication)
		{
			this
				.WhenValueChanged(x => x.EqualRecords)
				.Subscribe(x => EqualRecordsVisibility = AppHelpers.ToVisibility(x > 0));

			this
				.WhenValueChanged(x => x.AddedRecordsDetected)
				.Subscribe(x => AddedRecordsVisibility = AppHelpers.ToVisibility(x > 0));

			this
				.WhenValueChanged(x => x.ChangedRecordsDetected)
				.Subscribe(x => ChangedRecordsVisibility = AppHelpers.ToVisibility(x > 0));

			this
				.WhenValueChanged(x => x.DeletedRecordsDetected)
				.Subscribe(x => DeletedRecordsVisibility = AppHelpers.ToVisibility(x > 0));
		}

		// WhenValueChanged also emits the initial Selected value at subscription. That runs
		// Validate once during construction, while SuspendProjectValidation is still true, so no
		// project-wide validation starts before this object is fully built.
		this
			.WhenValueChanged(x => x.Selected)
			.Subscribe(x =>
			{
				// Must come before Validate, which reads the selection back from Table rather than
				// from this property.
				Table.SetIsSelected(x);
				// Setup validity depends on the target database engine, so the caller's current
				// engine type is passed through.
				Validate(Caller.TargetDatabase.Engine.Type);

				// Only an OverviewViewModel caller gets the project-wide revalidation; for any
				// other caller the cast yields null and nothing runs.
				if (SuspendProjectValidation == false)
				{
					(Caller as OverviewViewModel)?.ValidateProjectRun(false);
				}
			});

		// From here on, Selected changes also trigger project validation.
		SuspendProjectValidation = false;
	}

	public IViewModel Caller { get; }

	public TableReplicationConfig Table { get; }

	/// <summary>
	/// While true, changing Selected still validates this table but skips the caller's project-wide
	/// validation.
	/// </summary>
	public bool SuspendProjectValidation { get; set => SetAndNotify(ref field, value); } = true;

	/// <summary>
	/// A null status replaces CopyStatus and returns early, so all derived copy fields keep their
	/// previous values.
	/// </summary>
	public void Rebuild(TransferStatus status)
	{
		CopyStatus = status;

		if (status is null)
		{
			return;
		}

		DataCopyTime = TimeSpan.FromMilliseconds(status.TimeTotalMs).Humanize(true);
		IsSlowMode = status.IsSlowMode;
		LoadMode = status.LoadMode?.Description();
		RecordsProcessed = status.RecordsProcessed;
		(RecordsProcessedUnitAmount, RecordsProcessedUnit) = Helper.SizeToSizeUnit(status.RecordsProcessed);
		TotalRecords = status.RecordsTotal;
		// The total row count goes into the amount unscaled, and its unit is the pluralised word
		// rather than a size unit.
		TotalRecordsUnitAmount = status.RecordsTotal;
		TotalRecordsUnit = Helper.PluralizeUnit((long)TotalRecordsUnitAmount, "rows");
		TotalBytes = status.BytesTotal;
		(TotalBytesUnitAmount, TotalBytesUnit) = Helper.SizeToSizeUnit(status.BytesTotal);
		var (recordsPerSecond, recordsPerSecondUnit) = Helper.SizeToSizeUnitExpanded(status.RecordsPerSecond);
		var (bytesPerSecond, bytesPerSecondUnit) = Helper.ByteUnitSize(status.BytesReadPerSecond);
		ThroughputRecords = recordsPerSecond;
		// The unit text from the helper has a suffix from StringResources appended; the bytes
		// throughput below gets the same treatment with a different resource.
		ThroughputRecordsUnit = recordsPerSecondUnit + StringResources.GetString(-1029272153);
		ThroughputBytes = bytesPerSecond;
		ThroughputBytesUnit = bytesPerSecondUnit + StringResources.GetString(-1029272243);
	}

	/// <summary>
	/// TotalRecords and TotalBytes are shared with Rebuild, so whichever method runs last sets
	/// them. A null stats object returns early after clearing ComparisonStatus.
	/// </summary>
	public void RebuildComparison(TableStats stats)
	{
		ComparisonStatus = stats;

		if (stats is null)
		{
			return;
		}

		ComparisonTime = TimeSpan.FromMilliseconds(stats.TimeTotalMs).Humanize(true);

		TotalRecords = stats.RecordsTotal;
		TotalRecordsUnitAmount = TotalRecords;
		TotalRecordsUnit = Helper.PluralizeUnit((long)TotalRecordsUnitAmount, "rows");

		TotalBytes = stats.BytesTotal;
		(TotalBytesUnitAmount, TotalBytesUnit) = Helper.SizeToSizeUnit(TotalBytes);

		// HasDifferences depends only on GetDifferencesTotal being above zero, not on the four
		// counts assigned below.
		HasDifferences = stats.GetDifferencesTotal() > 0;
		// In replication installation projects these assignments drive the visibility
		// subscriptions from the constructor. Example: AddedRecords 5 makes added rows visible,
		// while 0 keeps them collapsed.
		EqualRecords = stats.EqualRecords;
		AddedRecordsDetected = stats.AddedRecords;
		ChangedRecordsDetected = stats.ChangedRecords;
		DeletedRecordsDetected = stats.DeletedRecords;
		EqualRecordsUnit = Helper.PluralizeUnit(EqualRecords, "rows");
		AddedRecordsDetectedUnit = Helper.PluralizeUnit(AddedRecordsDetected, "rows");
		ChangedRecordsDetectedUnit = Helper.PluralizeUnit(ChangedRecordsDetected, "rows");
		DeletedRecordsDetectedUnit = Helper.PluralizeUnit(DeletedRecordsDetected, "rows");

		// Chart order is equal, differ, added, deleted. It does not follow the property order, so
		// any chart colours or legends that depend on position follow this list.
		RecordStateChartSeries = [
			new ("rows equal", EqualRecords),
			new ("rows differ", ChangedRecordsDetected),
			new ("rows added", AddedRecordsDetected),
			new ("rows deleted", DeletedRecordsDetected)
		];
	}

	/// <summary>
	/// Replicated counts go into properties separate from the detected ones, so a comparison result
	/// and a later replication result can be shown side by side. Neither visibility nor the chart
	/// changes here.
	/// </summary>
	public void RebuildReplication(TableStats stats)
	{
		ReplicationStatus = stats;

		if (stats is null)
		{
			return;
		}

		ReplicationTime = TimeSpan.FromMilliseconds(stats.TimeTotalMs).Humanize(true);
		AddedRecordsReplicated = stats.AddedRecords;
		ChangedRecordsReplicated = stats.ChangedRecords;
		DeletedRecordsReplicated = stats.DeletedRecords;
		AddedRecordsReplicatedUnit = Helper.PluralizeUnit(AddedRecordsReplicated, "rows");
		ChangedRecordsReplicatedUnit = Helper.PluralizeUnit(ChangedRecordsReplicated, "rows");
		DeletedRecordsReplicatedUnit = Helper.PluralizeUnit(DeletedRecordsReplicated, "rows");
	}

	/// <summary>
	/// Defaults to true, so an unselected or not-yet-validated table never counts as invalid.
	/// </summary>
	public bool MappingValid { get; set => SetAndNotify(ref field, value); } = true;

	public string? ErrorText { get; set => SetAndNotify(ref field, value); }

	public string? WarningText { get; set => SetAndNotify(ref field, value); }

	public bool HasRunErrors { get; set => SetAndNotify(ref field, value); }

	public bool HasRunWarnings { get; set => SetAndNotify(ref field, value); }

	public TransferStatus? CopyStatus { get; set => SetAndNotify(ref field, value); }

	public TableStats? ComparisonStatus { get; set => SetAndNotify(ref field, value); }

	public TableStats? ReplicationStatus { get; set => SetAndNotify(ref field, value); }

	public Visibility AddedRecordsVisibility { get; set => SetAndNotify(ref field, value); } = Visibility.Collapsed;

	public Visibility ChangedRecordsVisibility { get; set => SetAndNotify(ref field, value); } = Visibility.Collapsed;

	public Visibility DeletedRecordsVisibility { get; set => SetAndNotify(ref field, value); } = Visibility.Collapsed;

	public Visibility EqualRecordsVisibility { get; set => SetAndNotify(ref field, value); } = Visibility.Collapsed;

	public List<NamedValue>? RecordStateChartSeries { get; set => SetAndNotify(ref field, value); } = null!;

	public bool IsSlowMode { get; set => SetAndNotify(ref field, value); }

	public string? LoadMode { get; set => SetAndNotify(ref field, value); }

	public string? ComparisonTime { get; set => SetAndNotify(ref field, value); }

	public string? DataCopyTime { get; set => SetAndNotify(ref field, value); }

	public string? ReplicationTime { get; set => SetAndNotify(ref field, value); }

	public long TotalRecords { get; set => SetAndNotify(ref field, value); }

	public string? TotalRecordsUnit { get; set => SetAndNotify(ref field, value); }

	public long RecordsProcessed { get; set => SetAndNotify(ref field, value); }

	public double TotalRecordsUnitAmount { get; set => SetAndNotify(ref field, value); }

	public string? RecordsProcessedUnit { get; set => SetAndNotify(ref field, value); }

	public double RecordsProcessedUnitAmount { get; set => SetAndNotify(ref field, value); }

	public double ThroughputRecords { get; set => SetAndNotify(ref field, value); }

	public string? ThroughputRecordsUnit { get; set => SetAndNotify(ref field, value); }

	public long EqualRecords { get; set => SetAndNotify(ref field, value); }

	public string? EqualRecordsUnit { get; set => SetAndNotify(ref field, value); }

	public long AddedRecordsDetected { get; set => SetAndNotify(ref field, value); }

	public string? AddedRecordsDetectedUnit { get; set => SetAndNotify(ref field, value); }

	public long ChangedRecordsDetected { get; set => SetAndNotify(ref field, value); }

	public string? ChangedRecordsDetectedUnit { get; set => SetAndNotify(ref field, value); }

	public long DeletedRecordsDetected { get; set => SetAndNotify(ref field, value); }

	public string? DeletedRecordsDetectedUnit { get; set => SetAndNotify(ref field, value); }
	public string? AddedRecordsReplicatedUnit { get; set => SetAndNotify(ref field, value); }
	public long AddedRecordsReplicated { get; set => SetAndNotify(ref field, value); }
	public string? ChangedRecordsReplicatedUnit { get; set => SetAndNotify(ref field, value); }
	public long ChangedRecordsReplicated { get; set => SetAndNotify(ref field, value); }
	public string? DeletedRecordsReplicatedUnit { get; set => SetAndNotify(ref field, value); }
	public long DeletedRecordsReplicated { get; set => SetAndNotify(ref field, value); }

	public string? TotalBytesUnit { get; set => SetAndNotify(ref field, value); }

	public double TotalBytesUnitAmount { get; set => SetAndNotify(ref field, value); }

	public long TotalBytes { get; set => SetAndNotify(ref field, value); }

	public double ThroughputBytes { get; set => SetAndNotify(ref field, value); }

	public string? ThroughputBytesUnit { get; set => SetAndNotify(ref field, value); }

	public Util.ReplicationProjectType ProjectType { get; }

	public Meta.QualifiedName Name { get; set => SetAndNotify(ref field, value); } = null!;

	public string NameLowercased { get; set => SetAndNotify(ref field, value); } = null!;

	public Meta.QualifiedName TargetName { get; set => SetAndNotify(ref field, value); } = null!;

	public bool Selected { get; set => SetAndNotify(ref field, value); }

	public bool SelectedAndInvalid { get; set => SetAndNotify(ref field, value); }

	public string[] SourceComparisonKeyColumns { get; set => SetAndNotify(ref field, value); } = null!;

	public bool UsingCustomComparisonKey { get; set => SetAndNotify(ref field, value); }

	public bool ManuallyMapped { get; set => SetAndNotify(ref field, value); }

	public bool PartiallySelectedColumns { get; set => SetAndNotify(ref field, value); }

	public bool HasDifferences { get; set => SetAndNotify(ref field, value); }

	public bool UsingCustomWhere { get; set => SetAndNotify(ref field, value); }

	/// <summary>
	/// Runs on every Selected change, including the first emission during construction.
	/// </summary>
	private void Validate(Meta.EngineType engineType)
	{
		if (Table.GetIsSelected())
		{
			ErrorText = Table.ValidateTableSetup(engineType);
			// Any non-whitespace error text marks the mapping invalid.
			MappingValid = ErrorText.IsNullOrWhiteSpace();
			// Comparison-key warnings are checked only once setup has no errors, so an invalid
			// table shows only its error.
			WarningText = MappingValid ? Table.ValidateComparisonKey() : null;
		}
		else
		{
			// Deselected tables drop all messages and count as valid, which also clears
			// SelectedAndInvalid.
			ErrorText = null;
			WarningText = null;
			MappingValid = true;
		}
	}

	/// <summary>
	/// CallerMemberName fills in the name of the calling property setter, so each property raises
	/// its own change notification without passing its name.
	/// </summary>
	private void SetAndNotify<T>(ref T field, T value, [CallerMemberName] string propertyName = "")
	{
		// An equal value returns before the event, so assigning the same count twice does not
		// re-run WhenValueChanged subscribers.
		if (EqualityComparer<T>.Default.Equals(field, value))
		{
			return;
		}

		field = value;
		NotifyPropertyChanged(new PropertyChangedEventArgs(propertyName));
	}
}
