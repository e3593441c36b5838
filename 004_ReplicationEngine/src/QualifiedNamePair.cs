/*
 * Holds two qualified names, left and right, with value equality. Two pairs are equal when their
 * equality types match and their left and right names are equal under the default comparer, and
 * the hash code mixes the same three parts. ToString writes both names between resource-string
 * fragments and a closing brace. Clone copies both fields into a new pair.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using Meta;

/// <summary>
/// A pair of qualified names with value equality.
/// </summary>
public sealed class QualifiedNamePair : IEquatable<QualifiedNamePair>
{
    private QualifiedName left;
    private QualifiedName right;

    /// <summary>
    /// Used by Clone, and copies both fields as they are.
    /// </summary>
    protected QualifiedNamePair(QualifiedNamePair original)
    {
        left = original.left;
        right = original.right;
    }

    public QualifiedNamePair()
    {
    }

    protected Type GetEqualityType()
    {
        return typeof(QualifiedNamePair);
    }

    public QualifiedName GetLeft()
    {
        return left;
    }

    public void SetLeft(QualifiedName value)
    {
        left = value;
    }

    public QualifiedName GetRight()
    {
        return right;
    }

    public void SetRight(QualifiedName value)
    {
        right = value;
    }

    public override string ToString()
    {
        var builder = new StringBuilder(ResourceStrings.GetString(-1948836367));
        builder.Append(ResourceStrings.GetString(-1948799053));
        // PrintMembers always returns true, so a space is always appended before the closing
        // brace.
        if (PrintMembers(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }

    protected bool PrintMembers(StringBuilder builder)
    {
        // Throws an InsufficientExecutionStackException instead of letting the stack overflow if
        // formatting the names recurses too deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948799114));
        builder.Append((object)GetLeft());
        builder.Append(ResourceStrings.GetString(-1948836455));
        builder.Append((object)GetRight());
        return true;
    }

    public static bool operator !=(QualifiedNamePair first, QualifiedNamePair second)
    {
        return !(first == second);
    }

    public static bool operator ==(QualifiedNamePair first, QualifiedNamePair second)
    {
        // Two nulls are equal through ReferenceEquals. A null first operand with a non-null second
        // is unequal without calling Equals.
        return ReferenceEquals(first, second) || (first is not null && first.Equals(second));
    }

    public override int GetHashCode()
    {
        // Each step multiplies the running hash by the same constant and adds the next part's
        // hash, and a null name adds zero. Swapping left and right therefore usually changes the
        // hash.
        return (EqualityComparer<Type>.Default.GetHashCode(GetEqualityType()) * -1521134295
                + EqualityComparer<QualifiedName>.Default.GetHashCode(left)) * -1521134295
               + EqualityComparer<QualifiedName>.Default.GetHashCode(right);
    }

    public override bool Equals(object obj)
    {
        return Equals(obj as QualifiedNamePair);
    }

    public bool Equals(QualifiedNamePair other)
    {
        // GetEqualityType here always returns the same type, so for a non-null other the result
        // rests only on the two name comparisons.
        return ReferenceEquals(this, other)
               || (other is not null
                   && GetEqualityType() == other.GetEqualityType()
                   && EqualityComparer<QualifiedName>.Default.Equals(left, other.left)
                   && EqualityComparer<QualifiedName>.Default.Equals(right, other.right));
    }

    public QualifiedNamePair Clone()
    {
        return new QualifiedNamePair(this);
    }
}
