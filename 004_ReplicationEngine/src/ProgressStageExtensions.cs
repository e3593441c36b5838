/*
 * Classifies replication progress stages for display and builds the label text for each stage.
 * IsTransferStage picks the stages whose labels carry record and chunk counters. IsTrackedStage
 * picks the stages shown among Level 2 tasks. GetStageLabel returns text that may still contain
 * brace placeholders such as {loadedRecords} or {percentDone:0.00}, unformatted. The labels for
 * the validation and transfer stages depend on the data validation option and the storage
 * temperature passed in.
 */
using System;
using Meta.FileStorage;
using ReplicationEngine;
using ReplicationEngine.Options;

/// <summary>
/// Extensions for the ProgressStage enum.
/// </summary>
public static class ProgressStageExtensions
{
	/// <summary>
	/// Determines if the current stage should show additional counters for records copied and chunks copied - that will follow the stage description.
	/// </summary>
	/// <param name="stage">The ProgressStage.</param>
	/// <returns>Whether or not to show counters during this stage.</returns>
	public static bool IsTransferStage(this ProgressStage stage)
	{
		// Every stage listed here also appears in IsTrackedStage, so the transfer stages are a
		// subset of the tracked ones.
		switch (stage)
		{
			case ProgressStage.IntermediateRemapping:
			case ProgressStage.Copying:
			// This counts as a transfer stage even though its label, taken from
			// GetValidationLabel, holds no counter placeholders.
			case ProgressStage.DataValidationFetch:
			case ProgressStage.CompareData:
			case ProgressStage.SynchronizeData:
			case ProgressStage.ExportData:
			case ProgressStage.RestartFailedLoadRunTasks:          
				return true;
			default:
				return false;
		}
	}
	
	/// <summary>
	/// Determines if the current stage can be displayed - progresses in Level 2 tasks.
	/// </summary>
	/// <param name="stage">The ProgressStage.</param>
	/// <returns>Whether or not to show in Level 2 tasks.</returns>
	public static bool IsTrackedStage(this ProgressStage stage)
	{
		// Stages not listed, such as Connecting, ReadingMetadata or Mapping, return false and are
		// left out of Level 2 tasks.
		switch (stage)
		{
			case ProgressStage.DroppingTables:
			case ProgressStage.TruncatingTables:
			case ProgressStage.CreatingTables:
			case ProgressStage.IntermediateRemapping:
			case ProgressStage.Copying:
			case ProgressStage.CreatingIndexes:
			case ProgressStage.CreatingForeignKeys:
			case ProgressStage.DataValidationFetch:
			case ProgressStage.DataValidationCompare:
			case ProgressStage.CompareData:
			case ProgressStage.SynchronizeData:
			case ProgressStage.ExportData:
			case ProgressStage.CleanupFailedRunTasks:
			case ProgressStage.RestartFailedLoadRunTasks:
			case ProgressStage.RestartFailedIndexAndFkRunTasks:
				return true;				
			default:
				return false;
		}
	}

	/// <summary>
	/// Returns the string description of the ProgressStage value.
	/// </summary>
	/// <param name="stage">The ProgressStage.</param>
	/// <param name="operation">The ReplicationOperation.</param>
	/// <param name="storageTemperature">The storage temperature</param>
	/// <param name="dataValidation">The data validation option</param>
	public static string GetStageLabel(this ProgressStage stage, ReplicationEngine.ReplicationOperation operation, StorageTemperature storageTemperature, DataValidation dataValidation)
	{
		// Only the three validation and transfer cases depend on the extra arguments, and every
		// other stage ignores them.
		switch (stage)
		{
			case ProgressStage.Connecting:
				return "Connecting";
			case ProgressStage.Disconnecting:
				return "Disconnecting";
			case ProgressStage.RunningCustomScriptsBefore:
				return "Running Custom Scripts Before";
			case ProgressStage.RunningCustomScriptsAfter:
				return "Running Custom Scripts After";
			case ProgressStage.RunningCustomSysCommandBefore:
				return "Running Custom Sys Command Before";
			case ProgressStage.RunningCustomSysCommandAfter:
				return "Running Custom Sys Command After";
			case ProgressStage.ReadingMetadata:
				return "Reading Source Metadata";
			case ProgressStage.ReadingTargetMetadata:
				return "Reading Target Metadata";
			case ProgressStage.TableSizesApproximate:
				return "Measuring approximate table size";
			case ProgressStage.Mapping:
				return "Mapping Metadata";
			case ProgressStage.Deduplicating:
				return "Removing Duplicates";
			case ProgressStage.TableRecordCount:
				return "Counting Records";
			case ProgressStage.FetchingDdl:
				return "Fetching Target DDL";
			case ProgressStage.MapDdl:
				return "Mapping DDL";
			case ProgressStage.DroppingTables:
				return "Drop Tables";
			case ProgressStage.TruncatingTables:
				return "Truncate Tables";
			case ProgressStage.CreatingSchemas:
				return "Create Schemas";
			case ProgressStage.CreatingUserDataTypes:
				return "Create Custom Data Types";
			case ProgressStage.CreatingTables:
				return "Create Tables";
			case ProgressStage.DeltaCopyPreparation:
				return "Delta Copy Preparation";
			case ProgressStage.CutOffWarm:
				return "Final Preparation";
			case ProgressStage.CutOffHot:
				return "Cut Off Hot";
			case ProgressStage.Copying:
				// With Warm the label becomes "Transfer Data (Warmup) [Data: {loadedChunks}]". The
				// Replace strips the records placeholder, so only the chunk counter stays. Cold
				// adds nothing, because concatenating a null string adds no text.
				return ("Transfer Data" + GetTemperatureLabel(storageTemperature) + " [Records: {loadedRecords}][Data: {loadedChunks}]").Replace("[Records: {loadedRecords}]", "");				
			case ProgressStage.IntermediateRemapping:
				// This builds exactly the same label as Copying, so the two stages look identical
				// in progress output.
				return ("Transfer Data" + GetTemperatureLabel(storageTemperature) + " [Records: {loadedRecords}][Data: {loadedChunks}]").Replace("[Records: {loadedRecords}]", "");
			case ProgressStage.CreatingIndexes:
				return "Create Indexes";
			case ProgressStage.CreatingSequences:
				return "Create Sequences";
			case ProgressStage.CreatingForeignKeys:
				return "Create Foreign Keys";
			case ProgressStage.DropMySqlTempIndexes:
				return "Drop MySQL Temp Indexes";
			case ProgressStage.ConversionPrepare:
				return "Conversion Prepare";
			case ProgressStage.ConversionCleanup:
				return "Conversion Cleanup";
			case ProgressStage.ExportPrepare:
				return "Export Prepare";
			case ProgressStage.ExportData:
				return "Save Data";
			case ProgressStage.ExportCleanup:
				return "Export Cleanup";
			case ProgressStage.StorageCleanupBeforeLoad:
				return "Data Storage Cleanup Before Load";
			case ProgressStage.StorageCleanupAfterLoad:
				return "Data Storage Cleanup After Load";
			case ProgressStage.DataValidationFetch:
				// The text depends on the validation option. An option with no label gives null
				// here, not an empty string.
				return dataValidation.GetValidationLabel();
			case ProgressStage.DataValidationCompare:
				return "Compare Fingerprints";
			case ProgressStage.CompareData:
				// The {percentDone:0.00} placeholder carries its own two-decimal format specifier
				// inside the braces.
				return "Compare Data [Records: {loadedRecords}][Data: {loadedChunks}][Errors:{copyErrors}][Progress: {percentDone:0.00}%]";
			case ProgressStage.SynchronizeData:
				return "Synchronize Data [Records: {loadedRecords}][Data: {loadedChunks}][Errors:{copyErrors}][Progress: {percentDone:0.00}%]";
			case ProgressStage.CleanupFailedRunTasks:
				return "Cleanup Before Retry";
			case ProgressStage.RestartFailedLoadRunTasks:
				// Unlike the Copying label, this one keeps the records placeholder alongside the
				// chunk counter.
				return "Retry Data Transfer [Records: {loadedRecords}][Data: {loadedChunks}]";
			case ProgressStage.RestartFailedIndexAndFkRunTasks:
				return "Retry Indexes and Constraints";
			default:
				// Any stage without a case here yields an empty string.
				return string.Empty;
		}
	}

	/// <summary>
	/// Return string to append to the Copying and IntermediateRemapping progress
	/// </summary>
	internal static string? GetTemperatureLabel(StorageTemperature storageTemperature)
	{
		// Only the three temperatures are matched, and there is no discard arm. Any other enum
		// value throws SwitchExpressionException at run time. Cold's null adds nothing when
		// concatenated.
		return storageTemperature switch
		{
			StorageTemperature.Warm => " (Warmup)",
			StorageTemperature.Hot => " (Final)",
			StorageTemperature.Cold => null
		};
	}
}
