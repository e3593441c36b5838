/*
 * Carries one bulk-load request: the source and target tables, column mappings, key columns, load
 * mode and optional table names. All of these are fixed at creation, except the creation time and
 * the column indexes, which have setters. PrintMembers controls what the record's ToString shows.
 */
using System;
using System.Runtime.CompilerServices;
using System.Text;
using Meta;
using Meta.Loader;

public sealed record LoadRequest
{
	private DateTime _createdAt;

	public DateTime GetCreatedAt() => _createdAt;
	public void SetCreatedAt(DateTime value) => _createdAt = value;

	public required QualifiedName SourceTable { get; init; }
	public required QualifiedName TargetTable { get; init; }
	public required TransferStatistics Log { get; init; }
	public required LoaderColumnMappingSet ColumnMappings { get; init; }
	public required string[] KeyColumns { get; init; }
	public required bool IsDryRun { get; init; }
	public required LoadMode LoadBehavior { get; init; }
	public DirectTableWriterInfo WriterInfo { get; init; }
	public string TempTableName { get; init; }
	public string StagingName { get; init; }
	public string ErrorTableName { get; init; }

	/// <summary>
	/// Starts as an empty array, so GetIndexes returns non-null unless a caller sets null.
	/// </summary>
	private int[] _indexes = Array.Empty<int>();

	public int[] GetIndexes() => _indexes;
	public void SetIndexes(int[] value) => _indexes = value;

	/// <summary>
	/// Replaces the record's generated member listing so the method-backed values, creation time
	/// and indexes, appear too. Returning true tells ToString that members were written.
	/// </summary>
	private bool PrintMembers(StringBuilder builder)
	{
		// Throws InsufficientExecutionStackException instead of overflowing the stack if nested
		// ToString calls recurse too deeply.
		RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append(ResourceStrings.GetString(-1948836844)).Append(GetCreatedAt());
		builder.Append(ResourceStrings.GetString(-1948837051)).Append(SourceTable);
		builder.Append(ResourceStrings.GetString(-1948842641)).Append(TargetTable);
		builder.Append(ResourceStrings.GetString(-1948842245)).Append(Log);
		builder.Append(ResourceStrings.GetString(-1948837608)).Append(ColumnMappings);
		// Arrays are appended as objects, so the output shows the array's type name, not its
		// elements.
		builder.Append(ResourceStrings.GetString(-1948835986)).Append((object)KeyColumns);
		builder.Append(ResourceStrings.GetString(-1948781779)).Append(IsDryRun);
		builder.Append(ResourceStrings.GetString(-1948836862)).Append(LoadBehavior);
		builder.Append(ResourceStrings.GetString(-1948836032)).Append(WriterInfo);
		builder.Append(ResourceStrings.GetString(-1948837467)).Append(TempTableName);
		builder.Append(ResourceStrings.GetString(-1948836818)).Append(StagingName);
		builder.Append(ResourceStrings.GetString(-1948836404)).Append(ErrorTableName);
		builder.Append(ResourceStrings.GetString(-1948836733)).Append((object)GetIndexes());
		return true;
	}
}
