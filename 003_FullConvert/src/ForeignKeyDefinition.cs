/*
 * Describes a foreign key as a mutable value object: parent, referenced, child and alias table
 * names, three column lists and the delete and update actions. Equality compares every field plus
 * a fixed entity type, and the hash folds the same fields in the same order, so the two stay
 * consistent as long as any new field is added to both. The three column arrays are compared by
 * reference, so definitions built from separate arrays with equal contents are unequal. Clone goes
 * through the copying constructor, and ToString lists every field between a prefix and a closing
 * brace.
 */
using Meta;
using Meta.Model;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

public sealed class ForeignKeyDefinition : IEquatable<ForeignKeyDefinition>
{
    private Meta.QualifiedName parentTable;
    private Meta.QualifiedName referencedTable;
    private Meta.QualifiedName childTable;
    private Meta.QualifiedName childAlias;
    private string[] parentColumns;
    private string[] referencedColumns;
    private ForeignKeyAction onDeleteAction;
    private ForeignKeyAction onUpdateAction;
    private string[] childColumns;

    /// <summary>
    /// Copies each field one by one; the three column arrays are copied as references, so the copy
    /// and the original share them and a change to an element shows in both.
    /// </summary>
    protected ForeignKeyDefinition(ForeignKeyDefinition other)
    {
        parentTable = other.parentTable;
        referencedTable = other.referencedTable;
        childTable = other.childTable;
        childAlias = other.childAlias;
        parentColumns = other.parentColumns;
        referencedColumns = other.referencedColumns;
        onDeleteAction = other.onDeleteAction;
        onUpdateAction = other.onUpdateAction;
        childColumns = other.childColumns;
    }

    public ForeignKeyDefinition()
    {
    }

    /// <summary>
    /// Returns a fixed type, so the type check in Equals passes for any two instances.
    /// </summary>
    protected Type GetEntityType() => typeof (ForeignKeyDefinition);

    public Meta.QualifiedName GetParentTable() => parentTable;

    public void SetParentTable(Meta.QualifiedName value) => parentTable = value;

    public Meta.QualifiedName GetReferencedTable() => referencedTable;

    public void SetReferencedTable(Meta.QualifiedName value) => referencedTable = value;

    public Meta.QualifiedName GetChildTable() => childTable;

    public void SetChildTable(Meta.QualifiedName value) => childTable = value;

    public Meta.QualifiedName GetChildAlias() => childAlias;

    public void SetChildAlias(Meta.QualifiedName value) => childAlias = value;

    public string[] GetParentColumns() => parentColumns;

    public void SetParentColumns(string[] value) => parentColumns = value;

    public string[] GetReferencedColumns() => referencedColumns;

    public void SetReferencedColumns(string[] value) => referencedColumns = value;

    public ForeignKeyAction GetOnDeleteAction() => onDeleteAction;

    public void SetOnDeleteAction(ForeignKeyAction value) => onDeleteAction = value;

    public ForeignKeyAction GetOnUpdateAction() => onUpdateAction;

    public void SetOnUpdateAction(ForeignKeyAction value) => onUpdateAction = value;

    public string[] GetChildColumns() => childColumns;

    public void SetChildColumns(string[] value) => childColumns = value;

    /// <summary>
    /// The output is the prefix resource, a second resource shared with IndexDefinition, the
    /// fields, then a space and a closing brace; the space is always added because AppendFields
    /// returns true.
    /// </summary>
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(StringResources.GetString(-1029183803));
        builder.Append(StringResources.GetString(-1029270013));
        if (AppendFields(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }

    protected bool AppendFields(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing if the stack is close
        // to its limit.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        // Each field is written as a label resource followed by its value, in the order the fields
        // are declared.
        builder.Append(StringResources.GetString(-1029184177));
        builder.Append((object) GetParentTable());
        builder.Append(StringResources.GetString(-1029183766));
        builder.Append((object) GetReferencedTable());
        builder.Append(StringResources.GetString(-1029185265));
        builder.Append((object) GetChildTable());
        builder.Append(StringResources.GetString(-1029185239));
        builder.Append((object) GetChildAlias());
        builder.Append(StringResources.GetString(-1029185207));
        builder.Append((object) GetParentColumns());
        builder.Append(StringResources.GetString(-1029185168));
        builder.Append((object) GetReferencedColumns());
        builder.Append(StringResources.GetString(-1029185136));
        builder.Append(GetOnDeleteAction().ToString());
        builder.Append(StringResources.GetString(-1029185112));
        builder.Append(GetOnUpdateAction().ToString());
        builder.Append(StringResources.GetString(-1029185088));
        builder.Append((object) GetChildColumns());
        return true;
    }

    public static bool operator !=(ForeignKeyDefinition left, ForeignKeyDefinition right) => !(left == right);

    /// <summary>
    /// Identical references, including two nulls, are equal; a null left side with a non-null right
    /// side is unequal, and otherwise the comparison goes to Equals.
    /// </summary>
    public static bool operator ==(ForeignKeyDefinition left, ForeignKeyDefinition right)
    {
        return ReferenceEquals(left, right) || left is not null && left.Equals(right);
    }

    public override int GetHashCode()
    {
        // Each step multiplies the running value and adds the next field's hash in unchecked
        // arithmetic, so overflow wraps; null fields hash as zero through the default comparer.
        return ((((((((EqualityComparer<Type>.Default.GetHashCode(GetEntityType()) * -1521134295 + 
            EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(parentTable)) * -1521134295 + 
            EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(referencedTable)) * -1521134295 + 
            EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(childTable)) * -1521134295 + 
            EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(childAlias)) * -1521134295 + 
            EqualityComparer<string[]>.Default.GetHashCode(parentColumns)) * -1521134295 + 
            EqualityComparer<string[]>.Default.GetHashCode(referencedColumns)) * -1521134295 + 
            EqualityComparer<ForeignKeyAction>.Default.GetHashCode(onDeleteAction)) * -1521134295 + 
            EqualityComparer<ForeignKeyAction>.Default.GetHashCode(onUpdateAction)) * -1521134295 + 
            EqualityComparer<string[]>.Default.GetHashCode(childColumns);
    }

    public override bool Equals(object obj)
    {
        // An object of another type becomes null through the as cast and so compares unequal.
        return Equals(obj as ForeignKeyDefinition);
    }

    public bool Equals(ForeignKeyDefinition other)
    {
        // Short-circuits on the first differing field, checking the type first and the child
        // columns last.
        return ReferenceEquals(this, other) || other is not null && GetEntityType() == other.GetEntityType() && 
            EqualityComparer<Meta.QualifiedName>.Default.Equals(parentTable, other.parentTable) && 
            EqualityComparer<Meta.QualifiedName>.Default.Equals(referencedTable, other.referencedTable) && 
            EqualityComparer<Meta.QualifiedName>.Default.Equals(childTable, other.childTable) && 
            EqualityComparer<Meta.QualifiedName>.Default.Equals(childAlias, other.childAlias) && 
            EqualityComparer<string[]>.Default.Equals(parentColumns, other.parentColumns) && 
            EqualityComparer<string[]>.Default.Equals(referencedColumns, other.referencedColumns) && 
            EqualityComparer<ForeignKeyAction>.Default.Equals(onDeleteAction, other.onDeleteAction) && 
            EqualityComparer<ForeignKeyAction>.Default.Equals(onUpdateAction, other.onUpdateAction) && 
            EqualityComparer<string[]>.Default.Equals(childColumns, other.childColumns);
    }

    /// <summary>
    /// Only references are copied, so the clone's arrays are the same instances as the original's.
    /// </summary>
    public ForeignKeyDefinition Clone() => new ForeignKeyDefinition(this);
}
