/*
 * ALTER PARTITION FUNCTION name() SPLIT RANGE (value) | MERGE RANGE (value), written from the
 * T-SQL parsers' ALTER dispatch and the Omni converter (which has no Omni form for it): the
 * function name, the kind of change and the boundary value.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class AlterPartitionFunctionNode : Statement
{
    private AlterPartitionFunctionType _alterType;
    private SimpleName? _name;
    private SqlExpression? _value;

    public AlterPartitionFunctionNode(TextRange textRange) : base(textRange) { }

    internal AlterPartitionFunctionType GetAlterType() => _alterType;
    internal void SetAlterType(AlterPartitionFunctionType value) { _alterType = value; }

    [Child]
    internal SimpleName? Name { get => _name; set { _name = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression? Value { get => _value; set { _value = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(AlterPartitionFunctionNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_name is not null) visitor.Visit(_name);
        if (_value is not null) visitor.Visit(_value);

        base.AcceptChildren(ref visitor);
    }
}
