/*
 * A typed node with a DataTypeReference operand and two SqlExpression children, all optional and
 * linked back to this node when set. Visitors reach the operand first, then First and Second, then
 * the base class.
 */
using Parser.Base;

internal sealed class IdentityFunction2 : TypedNodeBase
{
    /// <summary>
    /// The operand is a DataTypeReference, so the type and its numeric literals live in that node
    /// rather than here.
    /// </summary>
    private DataTypeReference _operand;
    private SqlExpression _first;
    private SqlExpression _second;

    public IdentityFunction2(TextRange range) : base(range)
    {
    }

    [Child]
    internal DataTypeReference Operand { get => _operand; set { _operand = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression First { get => _first; set { _first = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression Second { get => _second; set { _second = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322539194);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null)
        {
            visitor.Visit(Operand);
        }

        if (First != null)
        {
            visitor.Visit(First);
        }

        if (Second != null)
        {
            visitor.Visit(Second);
        }

        base.AcceptChildren(ref visitor);
    }
}
