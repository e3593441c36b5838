/*
 * A reference to a named object with an optional alias and further optional parts typed as
 * SystemTimePeriod, TableSampleNode and WithOptions, each held as a reparented child. IsNamed lets
 * callers match a name against either the alias or the full name. Visiting follows the order Name,
 * Schema, Alias, Owner, Database.
 */
using Parser.Base;
using System;

internal sealed class NamedObjectReference(TextRange range) : AstNode(range)
{
    private FullyQualifiedNameNode? _name;
    private SystemTimePeriod? _schema;
    private SimpleName? _alias;
    private TableSampleNode? _owner;
    private WithOptions? _database;

    [Parser.Base.Child]
    internal FullyQualifiedNameNode? Name
    {
        get { return _name; }
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SystemTimePeriod? Schema
    {
        get { return _schema; }
        set
        {
            _schema = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName? Alias
    {
        get { return _alias; }
        set
        {
            _alias = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal TableSampleNode? Owner
    {
        get { return _owner; }
        set
        {
            _owner = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal WithOptions? Database
    {
        get { return _database; }
        set
        {
            _database = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Matches with ordinal, case-insensitive comparison, checking the alias first and falling back
    /// to the full name. With alias o, IsNamed("O") is true from the alias alone. A string that
    /// misses the alias goes on to compare Name.AsString, so the full name still matches when an
    /// alias exists. Name must be set whenever the alias does not match.
    /// </summary>
    internal bool IsNamed(string name)
    {
        SimpleName? alias = Alias;
        if (alias is not null && alias.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
            return true;

        return Name!.AsString.Equals(name, StringComparison.OrdinalIgnoreCase);
    }

    public override string NodeName => StringResolver.GetString(-322518873);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);

        if (Schema != null)
            visitor.Visit(Schema);

        if (Alias != null)
            visitor.Visit(Alias);

        if (Owner != null)
            visitor.Visit(Owner);

        if (Database != null)
            visitor.Visit(Database);

        base.AcceptChildren(ref visitor);
    }
}
