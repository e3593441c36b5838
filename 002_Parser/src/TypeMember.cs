/*
 * Holds two QualifiedName2 children and a DataTypeNode child, plus a Db2 TypeOption value kept
 * outside the child slots. AcceptChildren visits Left, Right and Modifier in that order, skips
 * nulls, and then defers to the base class.
 */
using Parser.Base;

internal sealed class TypeMember : AstNode
{
    /// <summary>
    /// Not a child: it gets no parent link and visitors never see it; it is read and written only
    /// through GetTypeOption and SetTypeOption.
    /// </summary>
    private Parser.Db2.TypeOption _typeOption;
    private QualifiedName2 _left;
    private QualifiedName2 _right;
    private DataTypeNode _modifier;

    public TypeMember(TextRange range)
        : base(range)
    {
    }

    internal Parser.Db2.TypeOption GetTypeOption()
    {
        return _typeOption;
    }

    internal void SetTypeOption(Parser.Db2.TypeOption value)
    {
        _typeOption = value;
    }

    [Child]
    internal QualifiedName2 Left { get => _left; set { _left = value; value?.SetParentNode(this); } }

    [Child]
    internal QualifiedName2 Right { get => _right; set { _right = value; value?.SetParentNode(this); } }

    [Child]
    internal DataTypeNode Modifier { get => _modifier; set { _modifier = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322514705);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
        {
            visitor.Visit(Left);
        }

        if (Right != null)
        {
            visitor.Visit(Right);
        }

        if (Modifier != null)
        {
            visitor.Visit(Modifier);
        }

        base.AcceptChildren(ref visitor);
    }
}
