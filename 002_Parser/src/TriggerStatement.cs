/*
 * Models a trigger statement with two plain values, an enabled flag and a TriggerOnType, plus a
 * Body child and a lazily created list of name nodes. Assigning Body or reading Statements makes
 * this node the owner. AcceptChildren visits Body before every non-null list element and then
 * hands off to the base Statement. The flag and the kind are never visited, so visitor-based
 * passes must read them through their getters.
 */
using System.Collections.Immutable;
using System.Runtime.CompilerServices;

using Parser.Base;
using Parser.TSQL.Base.Ast;

using Parser.TSQL.Base;

internal sealed class TriggerStatement : Statement
{
    /// <summary>
    /// This flag is false until SetEnabled is called.
    /// </summary>
    private bool enabled__;
    private TriggerOnType triggerOnType__;
    private OwnedList<FullyQualifiedNameNode> _statements;
    private FullyQualifiedNameNode _body;

    public TriggerStatement(TextRange range) : base(range)
    {
    }

    internal bool GetEnabled()
    {
        return enabled__;
    }

    internal void SetEnabled(bool value)
    {
        enabled__ = value;
    }

    internal TriggerOnType GetTriggerOnType()
    {
        return triggerOnType__;
    }

    internal void SetTriggerOnType(TriggerOnType value)
    {
        triggerOnType__ = value;
    }

    [Child()]
    internal FullyQualifiedNameNode Body
    {
        get => _body;
        set
        {
            _body = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal OwnedList<FullyQualifiedNameNode> Statements
    {
        // The first read creates the list, so this property never returns null.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _statements ?? (_statements = new OwnedList<FullyQualifiedNameNode>(this));
    }

    public override string NodeName
        => StringResolver.GetString(-322536967);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
        {
            visitor.Visit(Body);
        }

        if (Statements != null)
        {
            foreach (var p in Statements)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
