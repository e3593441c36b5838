/*
 * Holds a set of table names, source connection infos and an optional target connection as an
 * immutable value with record-style equality. Equality and hashing use the runtime type and all
 * three fields, with the arrays compared by reference, and Clone makes a shallow copy that shares
 * the same arrays.
 */
using System;
using Meta;

public sealed class ConnInfoSet : IEquatable<ConnInfoSet>
{
    private readonly string[]    tableNames;
    private readonly ConnInfo[]  connInfos;
    private readonly ConnInfo    targetConnection;
    /// <summary>
    /// Copies field references only, so the clone and the original share the same table-name and
    /// connection arrays.
    /// </summary>
    [global::System.Diagnostics.CodeAnalysis.SetsRequiredMembers]
    protected ConnInfoSet(ConnInfoSet original)
    {
        tableNames       = original.tableNames;
        connInfos        = original.connInfos;
        targetConnection = original.targetConnection;
    }

    public ConnInfoSet()
    {
    }

    /// <seealso cref="object.GetType" />
    protected Type GetRuntimeType()
    {
        return typeof(ConnInfoSet);
    }

    /// <summary>
    /// required makes callers set all three members in an object initializer, and init keeps them
    /// fixed afterwards.
    /// </summary>
    public required
        string[]
        TableNames
    {
        get => tableNames;
        init => tableNames = value;
    }

    public required
        ConnInfo[]
        ConnInfos
    {
        get => connInfos;
        init => connInfos = value;
    }

    /// <summary>
    /// A null target is allowed; the comparers used by Equals and GetHashCode accept null.
    /// </summary>
    public required
        ConnInfo?
        TargetConnection
    {
        get => targetConnection;
        init => targetConnection = value;
    }

    /// <inheritdoc />
    public override string ToString()
    {
        var builder = new global::System.Text.StringBuilder(ResourceStrings.GetString(-1948842522));
        builder.Append(ResourceStrings.GetString(-1948799053));

        if (AppendMembers(builder))
        {
            builder.Append(' ');
        }

        builder.Append('}');
        return builder.ToString();
    }

    protected bool
        AppendMembers(global::System.Text.StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException rather than overflowing the stack if nested
        // ToString calls recurse too deep.
        global::System.Runtime.CompilerServices.RuntimeHelpers
           .EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948842612));
        // Appending an array as an object writes the array's type name, not its elements.
        builder.Append((object)TableNames);
        builder.Append(ResourceStrings.GetString(-1948842565));
        builder.Append((object)ConnInfos);
        builder.Append(ResourceStrings.GetString(-1948842590));
        builder.Append((object?)TargetConnection);
        return true;
    }

    public static bool operator !=(ConnInfoSet? left, ConnInfoSet? right)
    {
        return !(left == right);
    }

    public static bool operator ==(ConnInfoSet? left, ConnInfoSet? right)
    {
        return left is null
            ? right is null
            : (object?)right is not null && left.Equals(right);
    }

    public override int GetHashCode()
    {
        // Starts from the runtime type's hash and folds in each field by multiplying the running
        // value by the same constant and adding the next hash; array hashes depend on the
        // reference, so equal contents in different arrays give different hashes.
        return ((global::System.Collections.Generic.EqualityComparer<Type>
                  .Default.GetHashCode(GetRuntimeType()) * -1521134295 +
               global::System.Collections.Generic.EqualityComparer<string[]>
                  .Default.GetHashCode(tableNames)) * -1521134295 +
               global::System.Collections.Generic.EqualityComparer<ConnInfo[]>
                  .Default.GetHashCode(connInfos)) * -1521134295 +
               global::System.Collections.Generic.EqualityComparer<ConnInfo>
                  .Default.GetHashCode(targetConnection);
    }

    public override bool Equals(object? obj)
    {
        return Equals(obj as ConnInfoSet);
    }

    public bool Equals(ConnInfoSet? other)
    {
        // Two sets are equal only if they are the same object, or if they share the runtime type,
        // hold the very same array instances and have equal target connections.
        return (object?)other is not null &&
               ((object)this == other ||
                GetRuntimeType() == other.GetRuntimeType() &&
                global::System.Collections.Generic.EqualityComparer<string[]>
                   .Default.Equals(tableNames, other.tableNames) &&
                global::System.Collections.Generic.EqualityComparer<ConnInfo[]>
                   .Default.Equals(connInfos, other.connInfos) &&
                global::System.Collections.Generic.EqualityComparer<ConnInfo?>
                   .Default.Equals(targetConnection, other.targetConnection));
    }

    public ConnInfoSet Clone()
    {
        return new ConnInfoSet(this);
    }
}
