/*
 * Defines syntax-tree node classes that keep their children in private fields and re-parent any
 * non-null child assigned through a setter. Each class's AcceptChildren hands the visitor each
 * non-null child in a fixed order, then calls the base walk. Flags and kinds sit behind Get/Set
 * methods instead of child properties, so a visitor walking children never reaches them. List
 * children are OwnedList collections that are created the first time they are read. A static
 * mapper builds a replacement column type tree, or returns null when a type needs no change. The
 * commit statement can build a separate Omni commit node.
 */
using System;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.SqlServer;

/// <summary>
/// Holds the options of a table clause as up to eleven optional child nodes, with a separate kind
/// value. Nothing here ties the kind to which child is set, so code that reads a child should still
/// check it for null.
/// </summary>
internal sealed class TableOptionsNode4 : AstNode
{
    /// <summary>
    /// Set and read only through SetOptionsKind and GetOptionsKind. It is not a child, so visitors
    /// walking the tree never see it.
    /// </summary>
    private TableOptionType _optionsKind;
    private MemoryOptionNode _compression;
    private DataCompressionNode _durability;
    private SingleExpressionNode3 _fileGroup;
    private SingleExpressionNode _fillFactor;
    private AssignedIdentifierOption _indexOption;
    private ExpressionHolderNode _lockEscalation;
    private WrapperNode5 _memoryOptimized;
    private ItemListNode7 _partitionScheme;
    private OnOffOptionsNode _rebuild;
    private TemporalRetentionClause _systemVersioning;
    private ItemListNode13 _textImage;
    public TableOptionsNode4(TextRange textRange) : base(textRange)
    {
    }
    internal TableOptionType GetOptionsKind()
    {
        return _optionsKind;
    }
    internal void SetOptionsKind(TableOptionType value)
    {
        _optionsKind = value;
    }
    /// <summary>
    /// Every child setter below works the same way. It stores the value and, if it is not null,
    /// makes this node its parent. Assigning null only clears the field and leaves the old child's
    /// parent link as it was. A node moved here from another tree reports this node as its parent
    /// afterwards, but the old owner still holds a reference to it.
    /// </summary>
    [Child]
    internal MemoryOptionNode Compression
    {
        get
        {
            return _compression;
        }
        set
        {
            _compression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal DataCompressionNode Durability
    {
        get
        {
            return _durability;
        }
        set
        {
            _durability = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SingleExpressionNode3 FileGroup
    {
        get
        {
            return _fileGroup;
        }
        set
        {
            _fileGroup = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SingleExpressionNode FillFactor
    {
        get
        {
            return _fillFactor;
        }
        set
        {
            _fillFactor = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal AssignedIdentifierOption IndexOption
    {
        get
        {
            return _indexOption;
        }
        set
        {
            _indexOption = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal ExpressionHolderNode LockEscalation
    {
        get
        {
            return _lockEscalation;
        }
        set
        {
            _lockEscalation = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal WrapperNode5 MemoryOptimized
    {
        get
        {
            return _memoryOptimized;
        }
        set
        {
            _memoryOptimized = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal ItemListNode7 PartitionScheme
    {
        get
        {
            return _partitionScheme;
        }
        set
        {
            _partitionScheme = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionsNode Rebuild
    {
        get
        {
            return _rebuild;
        }
        set
        {
            _rebuild = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal TemporalRetentionClause SystemVersioning
    {
        get
        {
            return _systemVersioning;
        }
        set
        {
            _systemVersioning = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal ItemListNode13 TextImage
    {
        get
        {
            return _textImage;
        }
        set
        {
            _textImage = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// The display name is looked up from StringResolver by a numeric key, not written as a
    /// literal. Every class below gets its name the same way.
    /// </summary>
    public override string NodeName => StringResolver.GetString(-322518832);
    /// <summary>
    /// Children are visited in the order the properties are declared, and unset options are
    /// skipped. A visitor that relies on order sees Compression first and TextImage last, whatever
    /// order the options had in the script.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Compression is not null)
        {
            visitor.Visit(Compression);
        }
        if (Durability is not null)
        {
            visitor.Visit(Durability);
        }
        if (FileGroup is not null)
        {
            visitor.Visit(FileGroup);
        }
        if (FillFactor is not null)
        {
            visitor.Visit(FillFactor);
        }
        if (IndexOption is not null)
        {
            visitor.Visit(IndexOption);
        }
        if (LockEscalation is not null)
        {
            visitor.Visit(LockEscalation);
        }
        if (MemoryOptimized is not null)
        {
            visitor.Visit(MemoryOptimized);
        }
        if (PartitionScheme is not null)
        {
            visitor.Visit(PartitionScheme);
        }
        if (Rebuild is not null)
        {
            visitor.Visit(Rebuild);
        }
        if (SystemVersioning is not null)
        {
            visitor.Visit(SystemVersioning);
        }
        if (TextImage is not null)
        {
            visitor.Visit(TextImage);
        }
        // The base walk runs after this node's own children, so anything the base class visits
        // comes last.
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A predicate over two operand expressions with an optional escape literal. Negation is kept as a
/// flag on the node instead of as a wrapping node.
/// </summary>
internal sealed class BinaryPredicateNode : SqlExpression
{
    /// <summary>
    /// Set and read only through SetIsNegated and GetIsNegated. A visitor that walks children alone
    /// cannot tell a negated predicate from a plain one and must ask this node.
    /// </summary>
    private bool _isNegated;
    private SqlExpression _leftOperand;
    private SqlExpression _rightOperand;
    /// <summary>
    /// Null when the script gives no escape. When it is present, it is visited after both operands.
    /// </summary>
    private QuotedStringLiteral _escape;
    internal BinaryPredicateNode(TextRange textRange) : base(textRange)
    {
    }
    [Child]
    internal SqlExpression LeftOperand
    {
        get
        {
            return _leftOperand;
        }
        set
        {
            _leftOperand = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SqlExpression RightOperand
    {
        get
        {
            return _rightOperand;
        }
        set
        {
            _rightOperand = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QuotedStringLiteral Escape
    {
        get
        {
            return _escape;
        }
        set
        {
            _escape = value;
            value?.SetParentNode(this);
        }
    }
    internal bool GetIsNegated()
    {
        return _isNegated;
    }
    internal void SetIsNegated(bool value)
    {
        _isNegated = value;
    }
    public override string NodeName => StringResolver.GetString(-322516655);
    /// <summary>
    /// Visit order is left operand, right operand, then escape. A missing operand is skipped
    /// without an error, so a visitor may meet a predicate with only one side.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeftOperand is not null)
        {
            visitor.Visit(LeftOperand);
        }
        if (RightOperand is not null)
        {
            visitor.Visit(RightOperand);
        }
        if (Escape is not null)
        {
            visitor.Visit(Escape);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A Db2 statement with no fields or children of its own. Only its text range and node name
/// identify it.
/// </summary>
internal sealed class Db2OtherStatement : Parser.Db2.Ast.Statement
{
    public Db2OtherStatement(TextRange textRange) : base(textRange)
    {
    }
    public override string NodeName => StringResolver.GetString(-322511335);
}

/// <summary>
/// The Teradata counterpart of the catch-all statement above, likewise without children, so its
/// text range is the only record of what it held.
/// </summary>
internal sealed class TeradataOtherStatement : Parser.Teradata.Ast.Statement
{
    public TeradataOtherStatement(TextRange textRange) : base(textRange)
    {
    }
    public override string NodeName => StringResolver.GetString(-322518189);
}

/// <summary>
/// A Teradata parameter declaration. The parameter kind is a plain value, while the data type
/// identifier and the default expression are children.
/// </summary>
internal sealed class ParameterDeclarationNode : AstNode
{
    private Parser.Teradata.ParameterDeclarationType _parameterKind;
    private IdentifierNode _dataType;
    /// <summary>
    /// Null when the declaration has no default. Visitors then reach only the data type.
    /// </summary>
    private Parser.Teradata.Ast.Expression _defaultValue;
    public ParameterDeclarationNode(TextRange textRange) : base(textRange)
    {
    }
    internal Parser.Teradata.ParameterDeclarationType GetParameterKind()
    {
        return _parameterKind;
    }
    internal void SetParameterKind(Parser.Teradata.ParameterDeclarationType value)
    {
        _parameterKind = value;
    }
    [Child]
    internal IdentifierNode DataType
    {
        get
        {
            return _dataType;
        }
        set
        {
            _dataType = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Parser.Teradata.Ast.Expression DefaultValue
    {
        get
        {
            return _defaultValue;
        }
        set
        {
            _defaultValue = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322516248);
    /// <summary>
    /// Visits the data type before the default value. A parameter with neither has nothing walked
    /// beyond the base call.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DataType is not null)
        {
            visitor.Visit(DataType);
        }
        if (DefaultValue is not null)
        {
            visitor.Visit(DefaultValue);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A node whose only content is a list of identifier expressions.
/// </summary>
internal sealed class ItemListNode12 : AstNode
{
    private OwnedList<IdentifierExpression> _items;
    public ItemListNode12(TextRange textRange) : base(textRange)
    {
    }
    [Child]
    internal OwnedList<IdentifierExpression> Items
    {
        // Lazy creation: the first read builds an empty list owned by this node, and later reads
        // return that same list. The getter therefore never returns null.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ?? (_items = new OwnedList<IdentifierExpression>(this));
    }
    public override string NodeName => StringResolver.GetString(-322518153);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Because the getter creates the list on demand, this check always passes. Merely walking
        // a node with no items allocates an empty list for it. Null entries inside the list are
        // skipped.
        if (Items is not null)
        {
            foreach (var item in Items)
            {
                if (item is not null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Maps a parsed column type to a replacement type tree for a target that lacks the source type.
/// </summary>
internal static class DataTypeMapper2
{
    /// <summary>
    /// Returns a newly built DataTypeSpecifier for the types listed in the switch, or null for
    /// every other type. A null result means the caller keeps the original type. dt must not be
    /// null, because its children are read before the switch.
    /// </summary>
    internal static DataTypeSpecifier MapToSupportedType(DataTypeSpecifier dt)
    {
        int precision;
        int scale;
        // The first argument of the type, truncated to int by the cast, or 1 when the type has no
        // first argument. For example, binary with no length becomes varbinary(1); decimal with no
        // arguments takes its default precision 18 instead and becomes numeric(18,0).
        precision = (int?)dt.FirstChild?.AsDecimal() ?? 1;
        // The second argument, or 0 when absent. For example, decimal(10) maps to numeric(10,0).
        scale = (int?)dt.SecondChild?.AsDecimal() ?? 0;
        // Worked cases from the arms below. datetime2(7) becomes datetime2(6), datetimeoffset(3)
        // becomes datetime2(3), and a bare datetime2 or time becomes precision 6. nvarchar(50)
        // becomes varchar(100), and nvarchar(5000) doubles to 10000, which is clamped to
        // varchar(8000). A bare nchar uses the default 1 and becomes char(2). money becomes
        // numeric(19,4), and tinyint becomes smallint with no arguments. Types such as int fall to
        // the last arm and return null.
        return dt.GetDataType() switch
        {
            // datetime/smalldatetime -> datetime2(6)
            DataType.DateTime or DataType.SmallDateTime =>
                DataTypeSpecifier.Create4(DataType.DateTime2, NumericLiteral.FromValue(6), null),

            // datetime2/datetimeoffset -> datetime2(min(val, 6))
            DataType.DateTime2 or DataType.DateTimeOffset =>
                dt.FirstChild != null
                    ? DataTypeSpecifier.Create4(DataType.DateTime2, NumericLiteral.FromValue(Math.Min(precision, 6)), null)
                    : DataTypeSpecifier.Create4(DataType.DateTime2, NumericLiteral.FromValue(6), null),

            // time -> time(min(val, 6))
            DataType.Time =>
                dt.FirstChild != null
                    ? DataTypeSpecifier.Create4(DataType.Time, NumericLiteral.FromValue(Math.Min(precision, 6)), null)
                    : DataTypeSpecifier.Create4(DataType.Time, NumericLiteral.FromValue(6), null),

            // money/smallmoney
            DataType.Money => DataTypeSpecifier.Create4(DataType.Numeric, NumericLiteral.FromValue(19), NumericLiteral.FromValue(4)),
            DataType.SmallMoney => DataTypeSpecifier.Create4(DataType.Numeric, NumericLiteral.FromValue(10), NumericLiteral.FromValue(4)),

            // decimal -> numeric
            DataType.Decimal => DataTypeSpecifier.Create4(DataType.Numeric, NumericLiteral.FromValue(dt.FirstChild == null ? 18 : precision), NumericLiteral.FromValue(scale)),

            // nchar -> char(clamp(2 * val, 0, 8000))
            DataType.NChar =>
                DataTypeSpecifier.Create4(DataType.Char, NumericLiteral.FromValue(precision = Math.Clamp(precision * 2, 0, 8000)), null),

            // nvarchar -> varchar(clamp(2 * val, 0, 8000))
            DataType.NVarchar =>
                DataTypeSpecifier.Create4(DataType.Varchar, NumericLiteral.FromValue(precision = Math.Clamp(precision * 2, 0, 8000)), null),

            // hierarchyid -> varchar(255)
            DataType.HierarchyId =>
                DataTypeSpecifier.Create4(DataType.Varchar, NumericLiteral.FromValue(255), null),

            // tinyint -> smallint
            DataType.TinyInt =>
                DataTypeSpecifier.Create5(DataType.SmallInt),

            // binary -> varbinary
            DataType.Binary =>
                DataTypeSpecifier.Create4(DataType.VarBinary, NumericLiteral.FromValue(precision), null),

            // geography/geometry/ntext/nvarchar(max)/sql_variant/text/xml -> varchar(max)
            DataType.Geography or
            DataType.Geometry or
            DataType.NText or
            DataType.NVarcharMax or
            DataType.SqlVariant or
            DataType.Text or
            DataType.Xml =>
                DataTypeSpecifier.Create5(DataType.VarcharMax),

            // sysname -> varchar(128)
            DataType.SysName =>
                DataTypeSpecifier.Create4(DataType.Varchar, NumericLiteral.FromValue(128), null),

            // default -> null (no conversion)
            _ => null
        };
    }
}

/// <summary>
/// A foreign key: the local columns, the referenced table and its columns, two referential actions
/// and a replication flag. Only the table and the two column lists are children.
/// </summary>
internal sealed class ForeignKeyConstraint : AstNode
{
    /// <summary>
    /// This flag and both actions are set and read through methods only, so visitors walking the
    /// constraint cannot see them.
    /// </summary>
    private bool _notForReplication;
    private ForeignKeyAction _deleteAction;
    private ForeignKeyAction _updateAction;
    /// <summary>
    /// Both column lists are built lazily, like the other OwnedList properties. This node does not
    /// check that the two lists are the same length.
    /// </summary>
    private OwnedList<SimpleName> _columns;
    private OwnedList<SimpleName> _referencedColumns;
    private FullyQualifiedNameNode _referencedTable;
    public ForeignKeyConstraint(TextRange textRange) : base(textRange)
    {
    }
    internal bool IsNotForReplication()
    {
        return _notForReplication;
    }
    internal void SetNotForReplication(bool value)
    {
        _notForReplication = value;
    }
    internal ForeignKeyAction GetDeleteAction()
    {
        return _deleteAction;
    }
    internal void SetDeleteAction(ForeignKeyAction value)
    {
        _deleteAction = value;
    }
    internal ForeignKeyAction GetUpdateAction()
    {
        return _updateAction;
    }
    internal void SetUpdateAction(ForeignKeyAction value)
    {
        _updateAction = value;
    }
    [Child]
    internal FullyQualifiedNameNode ReferencedTable
    {
        get
        {
            return _referencedTable;
        }
        set
        {
            _referencedTable = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<SimpleName> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columns ?? (_columns = new OwnedList<SimpleName>(this));
    }
    [Child]
    internal OwnedList<SimpleName> ReferencedColumns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _referencedColumns ?? (_referencedColumns = new OwnedList<SimpleName>(this));
    }
    public override string NodeName => StringResolver.GetString(-322513720);
    /// <summary>
    /// The referenced table is visited first, then every local column, then every referenced
    /// column. Null entries are skipped in both lists, and reading either list creates it if it is
    /// missing.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ReferencedTable is not null)
        {
            visitor.Visit(ReferencedTable);
        }
        if (Columns is not null)
        {
            foreach (var item in Columns)
            {
                if (item is not null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (ReferencedColumns is not null)
        {
            foreach (var item in ReferencedColumns)
            {
                if (item is not null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A CASE expression with an optional operand, separate lists of WHEN and THEN expressions, and an
/// optional ELSE.
/// </summary>
internal sealed class CaseExpression2 : BaseExpression
{
    /// <summary>
    /// WHEN and THEN expressions are stored in two separate lists instead of as pairs. Code that
    /// builds or rewrites this node has to keep the two lists in step itself.
    /// </summary>
    private OwnedList<SqlExpression> _whenExpressions;
    private OwnedList<SqlExpression> _thenExpressions;
    private SqlExpression _elseExpression;
    /// <summary>
    /// Null for the searched form of CASE, where only the WHEN expressions carry conditions.
    /// </summary>
    private SqlExpression _operandExpression;
    public CaseExpression2(TextRange textRange) : base(textRange)
    {
    }
    [Child]
    internal SqlExpression ElseExpression
    {
        get
        {
            return _elseExpression;
        }
        set
        {
            _elseExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SqlExpression OperandExpression
    {
        get
        {
            return _operandExpression;
        }
        set
        {
            _operandExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<SqlExpression> WhenExpressions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _whenExpressions ?? (_whenExpressions = new OwnedList<SqlExpression>(this));
    }
    [Child]
    internal OwnedList<SqlExpression> ThenExpressions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _thenExpressions ?? (_thenExpressions = new OwnedList<SqlExpression>(this));
    }
    public override string NodeName => StringResolver.GetString(-322515443);
    /// <summary>
    /// The visit order differs from the written order. ELSE comes first, then the operand, then all
    /// WHEN expressions, then all THEN expressions. A visitor therefore never sees a WHEN next to
    /// its THEN, and it meets ELSE before either.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ElseExpression is not null)
        {
            visitor.Visit(ElseExpression);
        }
        if (OperandExpression is not null)
        {
            visitor.Visit(OperandExpression);
        }
        if (WhenExpressions is not null)
        {
            foreach (var item in WhenExpressions)
            {
                if (item is not null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (ThenExpressions is not null)
        {
            foreach (var item in ThenExpressions)
            {
                if (item is not null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A column list whose entries are JoinNode instances, held in a lazily created OwnedList.
/// </summary>
internal sealed class ColumnListNode2 : AstNode
{
    private OwnedList<JoinNode> _columns;
    public ColumnListNode2(TextRange textRange) : base(textRange)
    {
    }
    [Child]
    internal OwnedList<JoinNode> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columns ?? (_columns = new OwnedList<JoinNode>(this));
    }
    public override string NodeName => StringResolver.GetString(-322562689);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Always true, because reading Columns creates an empty list when none exists. Null
        // entries are skipped.
        if (Columns is not null)
        {
            foreach (var item in Columns)
            {
                if (item is not null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A Db2 commit statement carrying only a work flag.
/// </summary>
internal sealed class CommitTransactionStatement : Parser.Db2.Ast.Statement
{
    /// <summary>
    /// Read and written through GetHasWork and SetHasWork. It is not a child, so visitors cannot
    /// see it.
    /// </summary>
    private bool _hasWork;
    public CommitTransactionStatement(TextRange textRange) : base(textRange)
    {
    }
    /// <summary>
    /// Builds a new Omni commit node that shares only this statement's text range. The work flag is
    /// not passed on, and the new node is not attached as a child of this one.
    /// </summary>
    internal Parser.Omni.Ast.CommitTran ToOmniCommit()
    {
        return new Parser.Omni.Ast.CommitTran(TextRange);
    }
    internal bool GetHasWork()
    {
        return _hasWork;
    }
    internal void SetHasWork(bool value)
    {
        _hasWork = value;
    }
    public override string NodeName => StringResolver.GetString(-322511187);
}
