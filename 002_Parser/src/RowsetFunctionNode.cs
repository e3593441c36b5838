/*
 * Holds a rowset function call as a tree node. The function kind is read and written through a
 * Get/Set pair, and three optional children hold the argument, data type and mode, each reparented
 * to this node when assigned. Visitors see the argument, then the data type, then the mode, then
 * the base node's children.
 */
using Parser.Base;
using Parser.TSQL.Base;

#nullable enable
internal sealed class RowsetFunctionNode : AstNode
{
    /// <summary>
    /// The kind is a plain value, not a child, so visitors never receive it. It stays at the enum's
    /// default until SetRowsetFunctionType is called.
    /// </summary>
    private RowsetFunctionLimitedType rowsetFunctionType;
    private PairedClauseNode argument;
    private ScriptBlockNode dataType;
    private ComparisonNode mode;
    public RowsetFunctionNode(TextRange a) : base(a)
    {
    }
    internal RowsetFunctionLimitedType GetRowsetFunctionType()
    {
        return this.rowsetFunctionType;
    }
    internal void SetRowsetFunctionType(RowsetFunctionLimitedType a)
    {
        this.rowsetFunctionType = a;
    }
    [Child]
    internal PairedClauseNode Argument
    {
        set
        {
            this.argument = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.argument;
        }
    }
    [Child]
    internal ScriptBlockNode DataType
    {
        set
        {
            this.dataType = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.dataType;
        }
    }
    [Child]
    internal ComparisonNode Mode
    {
        set
        {
            this.mode = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.mode;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322545229);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Argument != null)
        {
            a.Visit(this.Argument);
        }
        if (this.DataType != null)
        {
            a.Visit(this.DataType);
        }
        if (this.Mode != null)
        {
            a.Visit(this.Mode);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
