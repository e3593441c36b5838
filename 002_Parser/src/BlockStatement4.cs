/*
 * Statement node holding an on/off flag and an ordered list of child items. The flag is plain
 * state changed through SetEnabled and is never visited. The list is created on first read with
 * this statement as owner, and AcceptChildren visits its non-null entries in list order before the
 * base statement's children.
 */
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base.Ast;

#nullable enable
internal sealed class BlockStatement4 : Statement
{
    private bool enabled;
    private OwnedList<FullyQualifiedNameNode> statements;
    public BlockStatement4(TextRange a) : base(a)
    {
    }
    internal bool IsEnabled()
    {
        return this.enabled;
    }
    internal void SetEnabled(bool a)
    {
        this.enabled = a;
    }
    [Child]
    internal OwnedList<FullyQualifiedNameNode> Statements
    {
        get
        {
            return this.statements ?? (this.statements = new OwnedList<FullyQualifiedNameNode>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322537266);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Statements != null)
        {
            foreach (FullyQualifiedNameNode statement in (IEnumerable<FullyQualifiedNameNode>)this.Statements)
            {
                if (statement != null)
                {
                    a.Visit(statement);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
