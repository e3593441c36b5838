/*
 * Models a T-SQL BULK INSERT statement. The table, data file, format file, terminators and code
 * page are general expressions, the later settings are quoted-string literals, and any further
 * options sit in an owned list. Each child setter makes the statement the parent of the value.
 * AcceptChildren hands set children to the visitor in declaration order, then the option list,
 * then the base class's children. The option-type value is plain state and is never visited.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class BulkInsertStatement : AstNode
{
    /// <summary>
    /// Plain enum state set from outside through SetOptionType. It is not a tree node, so visitors
    /// never see it.
    /// </summary>
    private BulkInsertOptionType OptionType;

    public BulkInsertStatement(TextRange location) : base(location) {}

    internal BulkInsertOptionType GetOptionType() => OptionType;
    internal void SetOptionType(BulkInsertOptionType val) => OptionType = val;

    /// <summary>
    /// Like every child setter here, this stores the value and reparents it to the statement. A
    /// null assignment stores null and leaves any replaced node untouched.
    /// </summary>
    [Child]
    internal SqlExpression? TableName { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression? DataFile { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression? FormatFile { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression? FieldTerminator { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression? RowTerminator { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression? CodePage { get; set { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// From here on, the settings are typed as quoted-string literals rather than general
    /// expressions, so only that node type can be stored.
    /// </summary>
    [Child]
    internal QuotedStringLiteral? FirstRow { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? LastRow { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? BatchSize { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? MaxErrors { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? KeepIdentity { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? KeepNulls { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? CheckConstraints { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? FireTriggers { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? TableLock { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? OrderHint { get; set { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Created on first read with this statement as its owner. Reading it never yields null.
    /// </summary>
    [Child]
    internal OwnedList<ConstraintEntry> Options => field ??= new(this);

    public override string NodeName => StringResolver.GetString(-322532755);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(TableName != null) visitor.Visit(TableName);
        if(DataFile != null) visitor.Visit(DataFile);
        if(FormatFile != null) visitor.Visit(FormatFile);
        if(FieldTerminator != null) visitor.Visit(FieldTerminator);
        if(RowTerminator != null) visitor.Visit(RowTerminator);
        if(CodePage != null) visitor.Visit(CodePage);
        if(FirstRow != null) visitor.Visit(FirstRow);
        if(LastRow != null) visitor.Visit(LastRow);
        if(BatchSize != null) visitor.Visit(BatchSize);
        if(MaxErrors != null) visitor.Visit(MaxErrors);
        if(KeepIdentity != null) visitor.Visit(KeepIdentity);
        if(KeepNulls != null) visitor.Visit(KeepNulls);
        if(CheckConstraints != null) visitor.Visit(CheckConstraints);
        if(FireTriggers != null) visitor.Visit(FireTriggers);
        if(TableLock != null) visitor.Visit(TableLock);
        if(OrderHint != null) visitor.Visit(OrderHint);
        // The null test on Options always passes, because the getter allocates the list. Null
        // entries inside it are skipped one by one.
        if(Options != null) foreach(var child in Options)
        {
            if(child != null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
