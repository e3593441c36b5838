/*
 * Holds a GET DIAGNOSTICS request: a scope value and a detailed flag kept as plain fields, a
 * target expression, and a list of item pairs.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class GetDiagnosticsStatement : Statement
{
    public GetDiagnosticsStatement(TextRange TextRange) : base(TextRange)
    {
    }

    private GetDiagnosticsScope scope;

    internal GetDiagnosticsScope GetScope()
    {
        return scope;
    }

    internal void SetScope(GetDiagnosticsScope diagnosticsScope)
    {
        scope = diagnosticsScope;
    }

    /// <summary>
    /// False until SetDetailed(true) is called; it is not a child, so visitors do not see it.
    /// </summary>
    private bool detailed;

    internal bool IsDetailed()
    {
        return detailed;
    }

    internal void SetDetailed(bool isDetailed)
    {
        detailed = isDetailed;
    }

    private Expression target;

    [Child]
    internal Expression Target { get => target; set { target = value; value?.SetParentNode(this); } }

    private OwnedList<ReferencePairNode> items;

    [Child]
    internal OwnedList<ReferencePairNode> Items { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => items ??= new OwnedList<ReferencePairNode>(this); }

    public override string NodeName => StringResolver.GetString(-322512912);

    /// <summary>
    /// The target is visited before the items. The item list is created on first read, so it is
    /// never null here, and null entries inside it are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Target is not null) visitor.Visit(Target);
        if (this.Items is not null)
        {
            foreach (var item in Items)
            {
                if (item is not null) visitor.Visit(item);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
