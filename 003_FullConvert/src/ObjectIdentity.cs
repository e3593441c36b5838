/*
 * Two instances are equal exactly when their init-only engine and their mutable name, alias and
 * target all match. Equals, the == and != operators and GetHashCode all read those same four
 * fields. Two such instances are therefore interchangeable as keys until a setter changes one of
 * them. Clone goes through the private copy constructor, which assigns each field as it stands.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Text;
using Meta;

public sealed class ObjectIdentity : IEquatable<ObjectIdentity>
{
    private readonly EngineType engine;
    private QualifiedName name;
    private string alias;
    private QualifiedName target;

    /// <summary>
    /// SetsRequiredMembers lets Clone call this constructor without an object initializer for the
    /// required Engine; the engine field is still copied here.
    /// </summary>
    [SetsRequiredMembers]
    private ObjectIdentity(ObjectIdentity other)
    {
        engine = other.engine;
        name = other.name;
        alias = other.alias;
        target = other.target;
    }

    public ObjectIdentity()
    {
    }

    /// <summary>
    /// The class is sealed, so this always returns the same type and the type comparison in Equals
    /// never rejects an instance.
    /// </summary>
    private Type GetObjectType()
    {
        return typeof(ObjectIdentity);
    }

    public required EngineType Engine
    {
        get { return engine; }
        init { engine = value; }
    }

    public QualifiedName GetName()
    {
        return name;
    }

    public void SetName(QualifiedName value)
    {
        name = value;
    }

    public string GetAlias()
    {
        return alias;
    }

    public void SetAlias(string value)
    {
        alias = value;
    }

    public QualifiedName GetTarget()
    {
        return target;
    }

    public void SetTarget(QualifiedName value)
    {
        target = value;
    }

    /// <summary>
    /// The output is a resource-string header, then the fields, a space and a closing brace.
    /// AppendFields always returns true, so the space is always written.
    /// </summary>
    public override string ToString()
    {
        var builder = new StringBuilder(StringResources.GetString(-1029185387));
        builder.Append(StringResources.GetString(-1029270013));
        if (AppendFields(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }

    private bool AppendFields(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException rather than overflowing the stack if
        // formatting the name or target recurses deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResources.GetString(-1029185352));
        builder.Append(Engine.ToString());
        builder.Append(StringResources.GetString(-1029183766));
        builder.Append((object)GetName());
        builder.Append(StringResources.GetString(-1029185372));
        // A null alias appends nothing and prints as an empty value.
        builder.Append(GetAlias());
        builder.Append(StringResources.GetString(-1029185344));
        builder.Append((object)GetTarget());
        return true;
    }

    public static bool operator !=(ObjectIdentity left, ObjectIdentity right)
    {
        return !(left == right);
    }

    /// <summary>
    /// Two nulls are equal through ReferenceEquals; a null left operand with a non-null right one
    /// gives false without calling Equals.
    /// </summary>
    public static bool operator ==(ObjectIdentity left, ObjectIdentity right)
    {
        return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
    }

    /// <summary>
    /// Every mutable field feeds the hash, so calling SetName, SetAlias or SetTarget on an instance
    /// already used as a dictionary key or set member strands it in the wrong bucket.
    /// </summary>
    public override int GetHashCode()
    {
        return (((EqualityComparer<Type>.Default.GetHashCode(GetObjectType()) * -1521134295
            + EqualityComparer<EngineType>.Default.GetHashCode(engine)) * -1521134295
            + EqualityComparer<QualifiedName>.Default.GetHashCode(name)) * -1521134295
            + EqualityComparer<string>.Default.GetHashCode(alias)) * -1521134295
            + EqualityComparer<QualifiedName>.Default.GetHashCode(target);
    }

    /// <summary>
    /// An argument that is not an ObjectIdentity becomes null through as, and the typed Equals then
    /// returns false.
    /// </summary>
    public override bool Equals(object obj)
    {
        return Equals(obj as ObjectIdentity);
    }

    public bool Equals(ObjectIdentity other)
    {
        return ReferenceEquals(this, other)
            || (other is not null
                && GetObjectType() == other.GetObjectType()
                && EqualityComparer<EngineType>.Default.Equals(engine, other.engine)
                && EqualityComparer<QualifiedName>.Default.Equals(name, other.name)
                && EqualityComparer<string>.Default.Equals(alias, other.alias)
                && EqualityComparer<QualifiedName>.Default.Equals(target, other.target));
    }

    public ObjectIdentity Clone()
    {
        return new ObjectIdentity(this);
    }
}
