/*
 * A Db2 table constraint: its kind, the optional constraint name, the key columns of a PRIMARY KEY or UNIQUE, the condition of a CHECK, the columns and reference of a FOREIGN KEY, and the constraint options.
 */
using Parser.Base;
using Parser.Db2;

internal sealed class TableConstraintNode2 : AstNode
{
    private TableConstraintType _constraintType;
    private IdentifierExpression _name;
    private OwnedList<IdentifierExpression> _keyColumns;
    private CheckConstraint2 _checkCondition;
    private ForeignKeyNode _columnsAndReference;
    private ConstraintOptions _options;

    public TableConstraintNode2(TextRange range) : base(range)
    {
    }

    internal TableConstraintType GetConstraintType() => _constraintType;

    internal void SetConstraintType(TableConstraintType value) => _constraintType = value;

    [Child]
    internal IdentifierExpression Name
    {
        get => _name;
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<IdentifierExpression> KeyColumns => _keyColumns ??= new OwnedList<IdentifierExpression>(this);

    [Child]
    internal CheckConstraint2 CheckCondition
    {
        get => _checkCondition;
        set
        {
            _checkCondition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ForeignKeyNode ColumnsAndReference
    {
        get => _columnsAndReference;
        set
        {
            _columnsAndReference = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ConstraintOptions Options
    {
        get => _options;
        set
        {
            _options = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(TableConstraintNode2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);
        foreach (var item in KeyColumns)
            if (item != null)
                visitor.Visit(item);
        if (CheckCondition != null)
            visitor.Visit(CheckCondition);
        if (ColumnsAndReference != null)
            visitor.Visit(ColumnsAndReference);
        if (Options != null)
            visitor.Visit(Options);

        base.AcceptChildren(ref visitor);
    }
}
