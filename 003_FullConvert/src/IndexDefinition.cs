/*
 * Holds an index's table name, constraint name and column list as a mutable value object with
 * field-by-field equality, a matching hash, a text form and a copying constructor used by Clone.
 * Equality and hashing read the same fields, so equal definitions hash alike. The columns array is
 * compared by reference, so two definitions whose arrays hold the same names in distinct instances
 * are unequal.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

public sealed class IndexDefinition : IEquatable<IndexDefinition>
{
    private Meta.QualifiedName tableName;
    private string constraintName;
    private string[] columns;

    protected IndexDefinition(IndexDefinition other)
    {
        tableName = other.tableName;
        constraintName = other.constraintName;
        columns = other.columns;
    }

    public IndexDefinition()
    {
    }

    protected Type GetEntityType() => typeof (IndexDefinition);

    public Meta.QualifiedName GetTableName() => tableName;

    public void SetTableName(Meta.QualifiedName value) => tableName = value;

    public string GetConstraintName() => constraintName;

    public void SetConstraintName(string value) => constraintName = value;

    public string[] GetColumns() => columns;

    public void SetColumns(string[] value) => columns = value;

    /// <summary>
    /// The text is the prefix resource, a second resource, the fields, then a space and a closing
    /// brace; AppendFields always returns true, so the space is always added.
    /// </summary>
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(StringResources.GetString(-1029184160));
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
        // Throws InsufficientExecutionStackException rather than overflowing if the stack is
        // nearly exhausted.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResources.GetString(-1029289563));
        builder.Append((object) GetTableName());
        builder.Append(StringResources.GetString(-1029184122));
        builder.Append((object) GetConstraintName());
        builder.Append(StringResources.GetString(-1029184080));
        builder.Append((object) GetColumns());
        return true;
    }

    public static bool operator !=(IndexDefinition left, IndexDefinition right) => !(left == right);

    public static bool operator ==(IndexDefinition left, IndexDefinition right)
    {
        return ReferenceEquals(left, right) || left is not null && left.Equals(right);
    }

    /// <summary>
    /// Fields are combined by repeated multiply-and-add in the default unchecked context, so
    /// overflow wraps rather than throwing; the entity type is folded in first.
    /// </summary>
    public override int GetHashCode()
    {
        return ((EqualityComparer<Type>.Default.GetHashCode(GetEntityType()) * -1521134295 + 
            EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(tableName)) * -1521134295 + 
            EqualityComparer<string>.Default.GetHashCode(constraintName)) * -1521134295 + 
            EqualityComparer<string[]>.Default.GetHashCode(columns);
    }

    public override bool Equals(object obj)
    {
        return Equals(obj as IndexDefinition);
    }

    public bool Equals(IndexDefinition other)
    {
        return ReferenceEquals(this, other) || other is not null && GetEntityType() == other.GetEntityType() && 
            EqualityComparer<Meta.QualifiedName>.Default.Equals(tableName, other.tableName) && 
            EqualityComparer<string>.Default.Equals(constraintName, other.constraintName) && 
            EqualityComparer<string[]>.Default.Equals(columns, other.columns);
    }

    /// <summary>
    /// The copy shares the original's columns array, so changing an element of that array shows in
    /// both.
    /// </summary>
    public IndexDefinition Clone() => new IndexDefinition(this);
}
