/*
 * Models a control statement as a TSQL statement subclass with an optional name-node condition and
 * an optional expression body. Both setters make this statement the parent of the assigned node.
 */
#nullable enable

using System.Text;
using Parser.Base;
using Parser.Base.Interfaces.Ast;

internal sealed class ControlStatement : Parser.TSQL.Base.Ast.Statement
{
    private FullyQualifiedNameNode? _condition;
    private SqlExpression? _body;

    [Child] internal FullyQualifiedNameNode? Condition { get => _condition; set { _condition = value; value?.SetParentNode(this); } }
    [Child] internal SqlExpression? Body { get => _body; set { _body = value; value?.SetParentNode(this); } }

    public ControlStatement(TextRange textRange) : base(textRange) { }

    public override string NodeName => StringResolver.GetString(-322554187);

    /// <summary>
    /// The condition is visited before the body, either is skipped when null, and the base
    /// statement walk runs last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null) { visitor.Visit(Condition); }
        if (Body != null) { visitor.Visit(Body); }
        base.AcceptChildren(ref visitor);
    }
}
