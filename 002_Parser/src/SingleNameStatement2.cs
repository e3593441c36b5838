/*
 * Statement node with one optional SimpleName, which is parented to the statement when assigned
 * and is the only child visited before the base class's own.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

#nullable enable
internal sealed class SingleNameStatement2 : Statement
{
    private SimpleName? name;
    public SingleNameStatement2(TextRange range) : base(range)
    {
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal SimpleName? Name
    {
        get => name;
        set { name = value; value?.SetParentNode(this); }
    }

    public override string NodeName =>
        StringResolver.GetString(-322559827);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }
        base.AcceptChildren(ref visitor);
    }
}
