/*
 * Records the settings of a T-SQL SET statement. The atomic option kind, date format and
 * transaction isolation level are plain values. The optional language expression, name expression
 * and on/off option block are child nodes, visited in that order.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class SetOptionsStatement : AstNode
{
    /// <summary>
    /// These three values are not tree nodes and are never passed to a visitor. Each keeps its enum
    /// default until its setter is called.
    /// </summary>
    private AtomicSetOptionType AtomicSetOption;
    private DateFormatType DateFormat;
    private TransactionIsolation Isolation;

    public SetOptionsStatement(TextRange location) : base(location) {}

    internal AtomicSetOptionType GetAtomicSetOption() => AtomicSetOption;
    internal void SetAtomicSetOption(AtomicSetOptionType val) => AtomicSetOption = val;

    internal DateFormatType GetDateFormat() => DateFormat;
    internal void SetDateFormat(DateFormatType val) => DateFormat = val;

    internal TransactionIsolation GetTransactionIsolation() => Isolation;
    internal void SetTransactionIsolation(TransactionIsolation val) => Isolation = val;

    [Child]
    internal SqlExpression? Language { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression? Name { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal OnOffOptionNode? Options { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322551924);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Language != null) visitor.Visit(Language);
        if(Name != null) visitor.Visit(Name);
        if(Options != null) visitor.Visit(Options);
        base.AcceptChildren(ref visitor);
    }
}
