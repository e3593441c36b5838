/*
 * A Teradata statement node that keeps two SecurityContext values and two flags as plain state.
 * Its children are a target name, two string literals and a list of TableReference2 entries. Child
 * setters link each value back to this node, and the Items list is created on first read with this
 * node as owner. Visitors see Target, Source, Destination, then each non-null item, with the base
 * Statement last.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;

internal sealed class AuthorizationStatement : Parser.Teradata.Ast.Statement
{
    /// <summary>
    /// These four fields are plain values set through their Get/Set pairs; nothing in this class
    /// links them into the tree or passes them to a visitor.
    /// </summary>
    private bool _enabled;
    private SecurityContext _owner;
    private SecurityContext _grantee;
    private bool _granted;
    private OwnedList<TableReference2> _items;
    private QualifiedNameExpression _target;
    private StringLiteral2 _source;
    private StringLiteral2 _destination;

    public AuthorizationStatement(TextRange range)
        : base(range)
    {

    }

    internal bool GetEnabled()
    {
        return _enabled;
    }

    internal void SetEnabled(bool value)
    {
        this._enabled = value;
    }

    internal SecurityContext GetOwner()
    {
        return _owner;
    }

    internal void SetOwner(SecurityContext value)
    {
        this._owner = value;
    }

    internal SecurityContext GetGrantee()
    {
        return _grantee;
    }

    internal void SetGrantee(SecurityContext value)
    {
        this._grantee = value;
    }

    internal bool GetGranted()
    {
        return _granted;
    }

    internal void SetGranted(bool value)
    {
        this._granted = value;
    }

    [Child]
    internal QualifiedNameExpression Target
    {
        get => _target;
        // Assigning null clears the slot without a parent call; the same holds for Source and
        // Destination.
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal StringLiteral2 Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [Child]
    internal StringLiteral2 Destination
    {
        get => _destination;
        set { _destination = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<TableReference2> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ?? (_items = new OwnedList<TableReference2>(this));
    }

    public override string NodeName => StringResolver.GetString(-322620473);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Source != null)
        {
            visitor.Visit(Source);
        }

        if (Destination != null)
        {
            visitor.Visit(Destination);
        }

        // Reading Items here allocates an empty owned list if none exists yet, so a visit can
        // leave this node holding a list it lacked before.
        if (Items != null)
        {
            foreach (var n in Items)
            {
                if (n != null)
                    visitor.Visit(n);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
