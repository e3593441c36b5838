/*
 * Teradata create-table item that is either a column or a table constraint, chosen by a stored
 * item type, and can convert itself to the dialect-neutral create-table item. It also keeps an
 * identity flag plus children for a default value, an identity range and lists of columns and
 * constraints. Children are parented on assignment and lists are created on first read.
 * AcceptChildren visits Column, DefaultValue, Identity and Constraint, then the Columns and
 * Constraints lists.
 */
#pragma warning disable nullable

internal sealed class ColumnReference2 : global::Parser.Base.AstNode
{
    private global::Parser.Teradata.TableItemType _tableItemType;
    private bool _hasIdentity;
    private global::Parser.Base.OwnedList<global::ColumnDefinitionNode3> _columns;
    private global::Parser.Base.OwnedList<global::ColumnDefinition3> _constraints;
    private global::ColumnDefinitionNode3 _column;
    private global::NormalizeClauseNode _defaultValue;
    private global::RangeExpression _identity;
    private global::TableConstraintNode3 _constraint;

    public ColumnReference2(global::Parser.Base.TextRange textRange) : base(textRange) { }

    public global::Parser.Omni.Ast.CreateTableItem ToOmniCreateTableItem()
    {
        // The stored item type alone picks the branch, and the conversion reads only Column or
        // only Constraint, so DefaultValue, Identity, the identity flag and both lists are not
        // carried into the result.
        switch (GetItemType())
        {
            case global::Parser.Teradata.TableItemType.Column:
                // For a column item Column must be set, because its TextRange and conversion are
                // read without a null check, and the new item takes the column's range, not this
                // node's.
                return new global::Parser.Omni.Ast.CreateTableItem(Column.TextRange)
                {
                    Column = Column.ToColumnDefinition(),
                    Type = global::Parser.Omni.CreateTableItemType.Column
                };

            case global::Parser.Teradata.TableItemType.TableConstraint:
                // A constraint item likewise needs Constraint set, and the result takes the
                // constraint's range.
                return new global::Parser.Omni.Ast.CreateTableItem(Constraint.TextRange)
                {
                    TableConstraint = Constraint.ToOmniConstraint(),
                    Type = global::Parser.Omni.CreateTableItemType.TableConstraint
                };

            default:
                // Any other item type throws NotSupportedException, so callers must only convert
                // column or constraint items.
                throw new global::System.NotSupportedException();
        }
    }

    internal global::Parser.Teradata.TableItemType GetItemType() => _tableItemType;
    internal void SetItemType(global::Parser.Teradata.TableItemType value) => _tableItemType = value;

    /// <summary>
    /// The identity flag is stored apart from the Identity child, and nothing here keeps the two in
    /// step.
    /// </summary>
    internal bool GetHasIdentity() => _hasIdentity;
    internal void SetHasIdentity(bool value) => _hasIdentity = value;

    [global::Parser.Base.Child]
    internal global::ColumnDefinitionNode3 Column
    {
        get => _column;
        set { _column = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::NormalizeClauseNode DefaultValue
    {
        get => _defaultValue;
        set { _defaultValue = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::RangeExpression Identity
    {
        get => _identity;
        set { _identity = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::TableConstraintNode3 Constraint
    {
        get => _constraint;
        set { _constraint = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::ColumnDefinitionNode3> Columns
    {
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _columns ??= new global::Parser.Base.OwnedList<global::ColumnDefinitionNode3>(this);
    }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::ColumnDefinition3> Constraints
    {
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _constraints ??= new global::Parser.Base.OwnedList<global::ColumnDefinition3>(this);
    }

    public override string NodeName => global::StringResolver.GetString(-322518857);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Column != null)
            visitor.Visit(Column);
        if (DefaultValue != null)
            visitor.Visit(DefaultValue);
        if (Identity != null)
            visitor.Visit(Identity);
        if (Constraint != null)
            visitor.Visit(Constraint);
        if (Columns != null)
            foreach (var item in Columns)
                if (item != null)
                    visitor.Visit(item);
        if (Constraints != null)
            foreach (var item in Constraints)
                if (item != null)
                    visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
