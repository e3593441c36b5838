/*
 * Holds the settings for loading one table: source and target names, column mappings and column
 * lists, plus three flags kept in private fields behind get/set methods, while the rest are
 * init-only. Two instances are equal when every member matches, and GetHashCode folds in the same
 * members in the same order, so equality and hashing stay in step. Clone uses the copy constructor
 * to produce a shallow copy. The mapping index methods split the mapping positions by whether
 * their source column is in SelectedColumns.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using Meta;
using ReplicationEngine.Options;

#nullable enable
public sealed class TableLoadOptions : IEquatable<TableLoadOptions>
{
  /// <summary>
  /// The three fields below can be set after construction, yet they take part in Equals and
  /// GetHashCode, so changing one changes the object's hash code.
  /// </summary>
  private CommandFilters.CommandFilterType commandFilter;
  private bool clearBeforeLoad;
  private bool useBulkCopy;

  /// <summary>
  /// Lets this constructor satisfy the required members without an object initializer; every member
  /// is copied by assignment, so the arrays are shared with the original.
  /// </summary>
  [SetsRequiredMembers]
  protected TableLoadOptions(TableLoadOptions original)
  {
    this.SourceName = original.SourceName;
    this.TargetName = original.TargetName;
    this.ColumnMappings = original.ColumnMappings;
    this.ExtraColumns = original.ExtraColumns;
    this.ComparisonOptions = original.ComparisonOptions;
    this.SelectedColumns = original.SelectedColumns;
    this.ExcludedColumns = original.ExcludedColumns;
    this.Policy = original.Policy;
    this.ConfigName = original.ConfigName;
    this.commandFilter = original.commandFilter;
    this.LoadMode = original.LoadMode;
    this.clearBeforeLoad = original.clearBeforeLoad;
    this.useBulkCopy = original.useBulkCopy;
    this.StagingTable = original.StagingTable;
    this.ErrorTable = original.ErrorTable;
    this.DiffPath = original.DiffPath;
  }

  public TableLoadOptions()
  {
  }

  /// <summary>
  /// Always the same type, so the type check in Equals never separates two instances.
  /// </summary>
  protected Type GetRuntimeType()
  {
    return typeof (TableLoadOptions);
  }

  public required QualifiedName SourceName { get; init; }

  public required QualifiedName TargetName { get; init; }

  public required Meta.Loader.LoaderColumnMappingSet ColumnMappings { get; init; }

  public required string?[] ExtraColumns { get; init; }

  public required DataComparisonOptions? ComparisonOptions { get; init; }

  public required string[] SelectedColumns { get; init; }

  public required string[] ExcludedColumns { get; init; }

  public required TableStats Policy { get; init; }

  public required string ConfigName { get; init; }

  public CommandFilters.CommandFilterType GetCommandFilter()
  {
    return this.commandFilter;
  }

  public void SetCommandFilter(CommandFilters.CommandFilterType value)
  {
    this.commandFilter = value;
  }

  public Meta.LoadMode LoadMode { get; init; }

  public bool GetClearBeforeLoad()
  {
    return this.clearBeforeLoad;
  }

  public void SetClearBeforeLoad(bool value)
  {
    this.clearBeforeLoad = value;
  }

  public bool GetUseBulkCopy()
  {
    return this.useBulkCopy;
  }

  public void SetUseBulkCopy(bool value)
  {
    this.useBulkCopy = value;
  }

  public string StagingTable { get; init; }

  public string ErrorTable { get; init; }

  /// <summary>The folder the table's differences are written to and applied from (the project's diff folder).</summary>
  public string DiffPath { get; init; }

  /// <summary>
  /// Returns the positions of mappings whose source column name appears in SelectedColumns, in
  /// mapping order; for example, sources A, B, C with SelectedColumns [B] give 1. The query is
  /// deferred, so it reads the lists only when enumerated.
  /// </summary>
  public IEnumerable<int> GetMatchedMappingIndexes()
  {
    // Non-matching positions become -1 and are then filtered out, which works because real indexes
    // are never negative.
    return this.ColumnMappings.Mappings.Select<Meta.Loader.LoaderColumnMapping, int>((Func<Meta.Loader.LoaderColumnMapping, int, int>) ((a, b) => this.SelectedColumns.Contains<string>(a.Source.Name) ? b : -1)).Where<int>((Func<int, bool>) (a => a >= 0));
  }

  /// <summary>
  /// The complement of GetMatchedMappingIndexes: for the example there, this gives 0 and 2.
  /// </summary>
  public IEnumerable<int> GetUnmatchedMappingIndexes()
  {
    return this.ColumnMappings.Mappings.Select<Meta.Loader.LoaderColumnMapping, int>((Func<Meta.Loader.LoaderColumnMapping, int, int>) ((a, b) => this.SelectedColumns.Contains<string>(a.Source.Name) ? -1 : b)).Where<int>((Func<int, bool>) (a => a >= 0));
  }

  /// <summary>
  /// Wraps the property text as DataReplicationOptions { ... }; AppendProperties always returns
  /// true, so a space always precedes the closing brace.
  /// </summary>
  public override string ToString()
  {
    StringBuilder stringBuilder = new StringBuilder("DataReplicationOptions");
    stringBuilder.Append(" { ");
    if (this.AppendProperties(stringBuilder))
      stringBuilder.Append(' ');
    stringBuilder.Append('}');
    return stringBuilder.ToString();
  }

  protected bool AppendProperties(StringBuilder builder)
  {
    // Throws InsufficientExecutionStackException when the stack is nearly exhausted, before
    // appending members that call their own ToString.
    RuntimeHelpers.EnsureSufficientExecutionStack();
    builder.Append("SourceDatabase = ");
    builder.Append((object) this.SourceName);
    builder.Append(", TargetDatabase = ");
    builder.Append((object) this.TargetName);
    builder.Append(", Mappings = ");
    builder.Append((object) this.ColumnMappings);
    builder.Append(", UpdateableColumns = ");
    // Arrays are appended through their ToString, which gives the array type name rather than the
    // elements.
    builder.Append((object) this.ExtraColumns);
    builder.Append(", ComparerOption = ");
    builder.Append((object?) this.ComparisonOptions);
    builder.Append(", IdentityKeyColumns = ");
    builder.Append((object) this.SelectedColumns);
    builder.Append(", DataBucketingClauses = ");
    builder.Append((object) this.ExcludedColumns);
    builder.Append(", CellTransformationExpressions = ");
    builder.Append((object) this.Policy);
    builder.Append(", CleanupSQL = ");
    builder.Append((object) this.ConfigName);
    builder.Append(", DiffFilterType = ");
    builder.Append(this.GetCommandFilter().ToString());
    builder.Append(", LoadMode = ");
    builder.Append(this.LoadMode.ToString());
    builder.Append(", PreCheckDuplicatePrimaryKeys = ");
    builder.Append(this.GetClearBeforeLoad().ToString());
    builder.Append(", RestartOnFailure = ");
    builder.Append(this.GetUseBulkCopy().ToString());
    builder.Append(", PreparationQuery = ");
    builder.Append((object) this.StagingTable);
    builder.Append(", CompletionQuery = ");
    builder.Append((object) this.ErrorTable);
    return true;
  }

  public static bool operator !=(
    TableLoadOptions? left,
    TableLoadOptions? right)
  {
    return !(left == right);
  }

  /// <summary>
  /// True when both refer to the same object, including when both are null; a null left with a
  /// non-null right is false; otherwise Equals decides.
  /// </summary>
  public static bool operator ==(
    TableLoadOptions? left,
    TableLoadOptions? right)
  {
    return (object?) left == (object?) right || (object?) left != null && left.Equals(right);
  }

  public override int GetHashCode()
  {
    // Starts from the type's hash and, for each member in the order Equals compares them,
    // multiplies by -1521134295 and adds the member's hash. Arrays hash by reference, so equal
    // contents in separate arrays usually give different codes.
    return ((((((((((((((EqualityComparer<Type>.Default.GetHashCode(this.GetRuntimeType()) * -1521134295 + EqualityComparer<QualifiedName>.Default.GetHashCode(this.SourceName)) * -1521134295 + EqualityComparer<QualifiedName>.Default.GetHashCode(this.TargetName)) * -1521134295 + EqualityComparer<Meta.Loader.LoaderColumnMappingSet>.Default.GetHashCode(this.ColumnMappings)) * -1521134295 + EqualityComparer<string?[]>.Default.GetHashCode(this.ExtraColumns)) * -1521134295 + EqualityComparer<DataComparisonOptions?>.Default.GetHashCode(this.ComparisonOptions!)) * -1521134295 + EqualityComparer<string[]>.Default.GetHashCode(this.SelectedColumns)) * -1521134295 + EqualityComparer<string[]>.Default.GetHashCode(this.ExcludedColumns)) * -1521134295 + EqualityComparer<TableStats>.Default.GetHashCode(this.Policy)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.ConfigName)) * -1521134295 + EqualityComparer<CommandFilters.CommandFilterType>.Default.GetHashCode(this.commandFilter)) * -1521134295 + EqualityComparer<Meta.LoadMode>.Default.GetHashCode(this.LoadMode)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(this.clearBeforeLoad)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(this.useBulkCopy)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.StagingTable)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.ErrorTable);
  }

  public override bool Equals(object? obj) => this.Equals(obj as TableLoadOptions);

  public bool Equals(TableLoadOptions? other)
  {
    // Arrays are compared by reference through EqualityComparer default, so two options built with
    // separate but identical column arrays are not equal, while a Clone shares the arrays and so
    // equals its source.
    return (object) this == (object?) other || (object?) other != null && this.GetRuntimeType() == other.GetRuntimeType() && EqualityComparer<QualifiedName>.Default.Equals(this.SourceName, other.SourceName) && EqualityComparer<QualifiedName>.Default.Equals(this.TargetName, other.TargetName) && EqualityComparer<Meta.Loader.LoaderColumnMappingSet>.Default.Equals(this.ColumnMappings, other.ColumnMappings) && EqualityComparer<string?[]>.Default.Equals(this.ExtraColumns, other.ExtraColumns) && EqualityComparer<DataComparisonOptions?>.Default.Equals(this.ComparisonOptions, other.ComparisonOptions) && EqualityComparer<string[]>.Default.Equals(this.SelectedColumns, other.SelectedColumns) && EqualityComparer<string[]>.Default.Equals(this.ExcludedColumns, other.ExcludedColumns) && EqualityComparer<TableStats>.Default.Equals(this.Policy, other.Policy) && EqualityComparer<string>.Default.Equals(this.ConfigName, other.ConfigName) && EqualityComparer<CommandFilters.CommandFilterType>.Default.Equals(this.commandFilter, other.commandFilter) && EqualityComparer<Meta.LoadMode>.Default.Equals(this.LoadMode, other.LoadMode) && EqualityComparer<bool>.Default.Equals(this.clearBeforeLoad, other.clearBeforeLoad) && EqualityComparer<bool>.Default.Equals(this.useBulkCopy, other.useBulkCopy) && EqualityComparer<string>.Default.Equals(this.StagingTable, other.StagingTable) && EqualityComparer<string>.Default.Equals(this.ErrorTable, other.ErrorTable);
  }

  /// <summary>
  /// The copy constructor copies every member, including the three mutable fields, so a fresh clone
  /// is equal to this instance.
  /// </summary>
  public TableLoadOptions Clone()
  {
    return new TableLoadOptions(this);
  }
}
