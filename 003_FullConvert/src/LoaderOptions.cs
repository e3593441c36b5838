/*
 * Holds the settings for one table load: a validation mode, a strict flag, table and key names, a
 * filter text, arrays of column types, key columns and ignored columns, a column mapping set and
 * value comparison options. Callers create it with a validation mode, fill the rest through
 * setters or properties, and copy it with Clone. Equality and hashing use the same ten fields plus
 * the runtime type. ToString prints each field after a label text.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Text;

public sealed class LoaderOptions : IEquatable<LoaderOptions>
{
    private ReplicationEngine.Options.DataValidation validation;

    private bool isStrict;

    /// <summary>
    /// Only the validation mode is set here. isStrict starts false, the three arrays start empty,
    /// and the name, filter, mapping and comparison members keep their defaults until set.
    /// </summary>
    public LoaderOptions(ReplicationEngine.Options.DataValidation validator) =>
        (validation) = (validator);

    /// <summary>
    /// Copies all ten fields one by one for Clone. The arrays are shared, not duplicated, so
    /// writing an element of GetKeyColumns() on a clone also changes the original. Assigning a new
    /// array through a setter affects only the one instance.
    /// </summary>
    [SetsRequiredMembers]
    private LoaderOptions(LoaderOptions original)
    {
        validation = original.validation;
        isStrict = original.isStrict;
        TableName = original.TableName;
        keyName = original.keyName;
        FilterExpression = original.FilterExpression;
        columnTypes = original.columnTypes;
        keyColumns = original.keyColumns;
        ignoredColumns = original.ignoredColumns;
        MappingSet = original.MappingSet;
        ComparisonOptions = original.ComparisonOptions;
    }

    /// <summary>
    /// Always writes the current validation mode to the out parameter; with no return value there
    /// is no failure case to check.
    /// </summary>
    public void TryGetValidation(out ReplicationEngine.Options.DataValidation validator) =>
        (validator) = this.GetValidation();

    /// <summary>
    /// Used for the type check in Equals and as the first term of GetHashCode; since the class is
    /// sealed it is the same for every instance.
    /// </summary>
    private Type GetEqualityType() => typeof(LoaderOptions);

    public ReplicationEngine.Options.DataValidation GetValidation()
    {
        return this.validation;
    }

    public void SetValidation(ReplicationEngine.Options.DataValidation value)
    {
        validation = value;
    }

    public bool IsStrict()
    {
        return this.isStrict;
    }

    public void SetIsStrict(bool value)
    {
        isStrict = value;
    }

    public Meta.QualifiedName TableName { get; set; }

    private Meta.QualifiedName keyName;
    public Meta.QualifiedName GetKeyName()
    {
        return this.keyName;
    }

    public void SetKeyName(Meta.QualifiedName value)
    {
        keyName = value;
    }

    public string FilterExpression { get; set; }

    /// <summary>
    /// Starts as an empty array rather than null, as do keyColumns and ignoredColumns, so a fresh
    /// instance prints, hashes and compares without null arrays.
    /// </summary>
    private Meta.ColumnType[] columnTypes = [];
    public Meta.ColumnType[] GetColumnTypes()
    {
        return this.columnTypes;
    }

    public void SetColumnTypes(Meta.ColumnType[] value)
    {
        columnTypes = value;
    }

    private string[] keyColumns = [];
    public string[] GetKeyColumns()
    {
        return this.keyColumns;
    }

    public void SetKeyColumns(string[] value)
    {
        keyColumns = value;
    }

    private string[] ignoredColumns = [];
    public string[] GetIgnoredColumns()
    {
        return this.ignoredColumns;
    }

    public void SetIgnoredColumns(string[] value)
    {
        ignoredColumns = value;
    }

    public Meta.Loader.LoaderColumnMappingSet MappingSet { get; set; }

    public ReplicationEngine.Options.ValueComparisonOptions ComparisonOptions { get; set; }

    public override string ToString()
    {
        // The heading text is looked up by numeric id. Then come " {", the member list, a space
        // (PrintMembers always returns true) and "}".
        var vb = new StringBuilder(StringResources.GetString(-1029184979));
        vb.Append($" {{");
        if (PrintMembers(vb))
        {
            vb.Append(' ');
        }
        vb.Append('}');
        return vb.ToString();
    }

    private bool PrintMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException when the stack is nearly used up, which stops
        // deep recursion through nested ToString calls.
        global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        // Each pair appends a label text looked up by id, then the member value. Append(object)
        // uses the value's ToString, so arrays print as their type name rather than their
        // elements, and a null member adds nothing after its label.
        builder.Append(StringResources.GetString(-1029184942));
        builder.Append(GetValidation().ToString());
        builder.Append(StringResources.GetString(-1029184906));
        builder.Append(IsStrict().ToString());
        builder.Append(StringResources.GetString(-1029184926));
        builder.Append((object)TableName);
        builder.Append(StringResources.GetString(-1029184887));
        builder.Append((object)GetKeyName());
        builder.Append(StringResources.GetString(-1029184846));
        builder.Append((object)FilterExpression);
        builder.Append(StringResources.GetString(-1029184805));
        builder.Append((object)GetColumnTypes());
        builder.Append(StringResources.GetString(-1029290518));
        builder.Append((object)GetKeyColumns());
        builder.Append(StringResources.GetString(-1029184832));
        builder.Append((object)GetIgnoredColumns());
        builder.Append(StringResources.GetString(-1029184793));
        builder.Append((object)MappingSet);
        builder.Append(StringResources.GetString(-1029290923));
        builder.Append((object)ComparisonOptions);
        return true;
    }

    public static bool operator !=(LoaderOptions? left, LoaderOptions? right) => !(left == right);

    /// <summary>
    /// Two nulls are equal by the reference check, and a null left with a non-null right is
    /// unequal; otherwise the typed Equals decides.
    /// </summary>
    public static bool operator ==(LoaderOptions? left, LoaderOptions? right) => ReferenceEquals(left, right) || (left is not null && left.Equals(right));

    /// <summary>
    /// Combines the type hash and the ten fields in the same order Equals compares them,
    /// multiplying the running value by a fixed constant before adding each field's hash; unchecked
    /// lets the products wrap instead of throwing. Every field is settable, so the hash changes
    /// after any setter runs. Do not modify an instance while it is a key in a hashed collection.
    /// </summary>
    public override int GetHashCode()
    {
        unchecked
        {
            var hashCode = EqualityComparer<Type>.Default.GetHashCode(GetEqualityType());
            hashCode = hashCode * -1521134295 + EqualityComparer<ReplicationEngine.Options.DataValidation>.Default.GetHashCode(validation);
            hashCode = hashCode * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(isStrict);
            hashCode = hashCode * -1521134295 + EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(TableName);
            hashCode = hashCode * -1521134295 + EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(keyName);
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(FilterExpression);
            hashCode = hashCode * -1521134295 + EqualityComparer<Meta.ColumnType[]>.Default.GetHashCode(columnTypes);
            hashCode = hashCode * -1521134295 + EqualityComparer<string[]>.Default.GetHashCode(keyColumns);
            hashCode = hashCode * -1521134295 + EqualityComparer<string[]>.Default.GetHashCode(ignoredColumns);
            hashCode = hashCode * -1521134295 + EqualityComparer<Meta.Loader.LoaderColumnMappingSet>.Default.GetHashCode(MappingSet);
            hashCode = hashCode * -1521134295 + EqualityComparer<ReplicationEngine.Options.ValueComparisonOptions>.Default.GetHashCode(ComparisonOptions);
            return hashCode;
        }
    }

    public override bool Equals(object? obj) => Equals(obj as LoaderOptions);

    public bool Equals(LoaderOptions? other)
    {
        if (ReferenceEquals(this, other))
        {
            return true;
        }

        // Stops at the first differing member. The default array comparers use reference identity,
        // so separate arrays with equal contents make two options unequal. A Clone shares its
        // source's arrays and so starts out equal to it.
        return other is not null
            && GetEqualityType() == other.GetEqualityType()
            && EqualityComparer<ReplicationEngine.Options.DataValidation>.Default.Equals(validation, other.validation)
            && EqualityComparer<bool>.Default.Equals(isStrict, other.isStrict)
            && EqualityComparer<Meta.QualifiedName>.Default.Equals(TableName, other.TableName)
            && EqualityComparer<Meta.QualifiedName>.Default.Equals(keyName, other.keyName)
            && EqualityComparer<string>.Default.Equals(FilterExpression, other.FilterExpression)
            && EqualityComparer<Meta.ColumnType[]>.Default.Equals(columnTypes, other.columnTypes)
            && EqualityComparer<string[]>.Default.Equals(keyColumns, other.keyColumns)
            && EqualityComparer<string[]>.Default.Equals(ignoredColumns, other.ignoredColumns)
            && EqualityComparer<Meta.Loader.LoaderColumnMappingSet>.Default.Equals(MappingSet, other.MappingSet)
            && EqualityComparer<ReplicationEngine.Options.ValueComparisonOptions>.Default.Equals(ComparisonOptions, other.ComparisonOptions);
    }

    /// <summary>
    /// Returns a shallow copy through the private copy constructor, so the arrays stay shared with
    /// this instance.
    /// </summary>
    public LoaderOptions Clone() => new LoaderOptions(this);
}
