/*
 * A statement holding one optional simple name as its operand. Assigning the name reparents it to
 * the statement, and visiting passes it on before the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class SingleOperandStatement : Statement
{
    public SingleOperandStatement(TextRange location) : base(location) {}

    [Child]
    internal SimpleName? Operand { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322559682);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Operand != null) visitor.Visit(Operand);
        base.AcceptChildren(ref visitor);
    }
}
