/*
 * Stores a trim call as an optional set of characters to strip and a source expression, plus a
 * TrimType value held outside the child tree. Setting either expression makes this node its
 * parent. The visitor sees the characters before the source, then the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class TrimExpressionNode : TypedNodeBase
{
    /// <summary>
    /// Read and written only through GetTrimType and SetTrimType, and not visited as a child.
    /// </summary>
    private TrimType trimType;

    [Child]
    internal SqlExpression TrimCharacters
    {
        get => trimCharacters;
        set
        {
            trimCharacters = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression trimCharacters;

    [Child]
    internal SqlExpression TrimSource
    {
        get => trimSource;
        set
        {
            trimSource = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression trimSource;

    public TrimExpressionNode(TextRange range)
        : base(range)
    {
    }

    internal TrimType GetTrimType()
    {
        return trimType;
    }

    internal void SetTrimType(TrimType value)
    {
        trimType = value;
    }

    public override string NodeName => StringResolver.GetString(-322543933);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TrimCharacters != null)
            visitor.Visit(TrimCharacters);
        if (TrimSource != null)
            visitor.Visit(TrimSource);
        base.AcceptChildren(ref visitor);
    }
}
