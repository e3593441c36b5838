/*
 * Describes one column definition or column-level option and maps it to either a neutral column
 * attribute or a neutral column constraint. The output produced, and the child nodes it reads,
 * depend on the attribute type and, for constraints, on the constraint type. The caller picks the
 * conversion method that matches. The remaining enum fields and children are kept for traversal
 * and direct reads and are not used by either conversion. AcceptChildren visits the children in
 * property declaration order.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata.Ast;
using Omni = Parser.Omni;

internal sealed class ColumnDefinition3 : AstNode
{
    /// <summary>
    /// The enum fields start at their types' zero value, and each one changes only through its own
    /// setter.
    /// </summary>
    private Parser.Teradata.ValueKeyword _valueKeyword;
    private Parser.Teradata.ColumnAttributeType _attributeType;
    private Parser.Teradata.GeneratedType _generatedType;
    private Parser.Teradata.DefaultType _defaultType;
    private Parser.Teradata.ColumnConstraintType _constraintType;
    private Parser.Teradata.TemporalQualifierKind _temporalQualifier;
    private Parser.Teradata.TemporalDim _temporalDim;
    private OwnedList<Expression>? _options;
    private OwnedList<SequenceOptions2>? _constraints;
    private StringLiteral2? _dataType;
    private StringLiteral2? _titleNode;
    private StringLiteral2? _formatNode;
    private Expression? _defaultExpression;
    private IdentifierNode? _characterSetName;
    private Expression? _checkExpression;
    private NullableOptionNode? _referencesClause;
    private QualifiedNameExpression? _caseSpecific;
    private QualifiedNameExpression? _notCaseSpecific;
    private IdentifierNode? _constraintName;
    private IntegerLiteralNode? _identity;
    private IdentifierNode? _aliasName;

    public ColumnDefinition3(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Maps the attribute type one to one: CaseSpecific to CaseSensitive, NotCaseSpecific to
    /// CaseInsensitive, Format to ColumnFormat and Title to Comment. NoCompress, Compress, Default
    /// and CharacterSet map to their namesakes. Only Default and CharacterSet copy a child into the
    /// result; every other attribute carries just its type and source range. Any other attribute
    /// type throws NotImplementedException, including NotNull, Null and Constraint.
    /// </summary>
    internal Omni.Ast.ColumnAttribute ToOmniColumnAttribute()
    {
        // Preconditions: Default requires DefaultExpression and CharacterSet requires
        // CharacterSetName, because both are dereferenced with the null-forgiving operator. For
        // example, an attribute type of Title yields a Comment attribute with no text attached.
        return AttributeType() switch
        {
            Parser.Teradata.ColumnAttributeType.CaseSpecific => new Omni.Ast.ColumnAttribute(TextRange)
            {
                Type = Omni.ColumnAttributeType.CaseSensitive
            },
            Parser.Teradata.ColumnAttributeType.NotCaseSpecific => new Omni.Ast.ColumnAttribute(TextRange)
            {
                Type = Omni.ColumnAttributeType.CaseInsensitive
            },
            Parser.Teradata.ColumnAttributeType.Format => new Omni.Ast.ColumnAttribute(TextRange)
            {
                Type = Omni.ColumnAttributeType.ColumnFormat
            },
            Parser.Teradata.ColumnAttributeType.Title => new Omni.Ast.ColumnAttribute(TextRange)
            {
                Type = Omni.ColumnAttributeType.Comment
            },
            Parser.Teradata.ColumnAttributeType.Default => new Omni.Ast.ColumnAttribute(TextRange)
            {
                Type = Omni.ColumnAttributeType.Default,
                DefaultExpression = DefaultExpression!.AsOmniExpression()
            },
            Parser.Teradata.ColumnAttributeType.CharacterSet => new Omni.Ast.ColumnAttribute(TextRange)
            {
                Type = Omni.ColumnAttributeType.CharacterSet,
                CharacterSet = CharacterSetName!.ToOmniIdentifier()
            },
            Parser.Teradata.ColumnAttributeType.NoCompress => new Omni.Ast.ColumnAttribute(TextRange)
            {
                Type = Omni.ColumnAttributeType.NoCompress
            },
            Parser.Teradata.ColumnAttributeType.Compress => new Omni.Ast.ColumnAttribute(TextRange)
            {
                Type = Omni.ColumnAttributeType.Compress
            },
            _ => throw new NotImplementedException()
        };
    }

    /// <summary>
    /// Accepts only Default, NotNull, Null and Constraint; any other attribute type throws
    /// NotImplementedException. Default is the one case that carries the optional ConstraintName,
    /// and it requires DefaultExpression. NotNull and Null both become a Nullability constraint and
    /// differ only in the NotNull flag, which is true and false respectively.
    /// </summary>
    internal Omni.Ast.ColumnConstraint ToOmniColumnConstraint()
    {
        // For Constraint, the nested switch on ConstraintType picks the shape. Unique and
        // PrimaryKey carry only their type, Check requires CheckExpression, and Referential
        // requires ReferencesClause. The referenced table comes from the clause's Expression, the
        // check option from GetNullableFlag, and the referenced column from the first of its
        // Arguments; with no arguments, LINQ's First throws InvalidOperationException. Any other
        // constraint type throws NotImplementedException. Default appears in both conversions, so
        // the same definition can become an attribute or a constraint depending on which method is
        // called.
        return AttributeType() switch
        {
            Parser.Teradata.ColumnAttributeType.Default => new Omni.Ast.ColumnConstraint(TextRange)
            {
                Name = ConstraintName?.ToOmniIdentifier(),
                Type = Omni.ColumnConstraintType.Default,
                Default = DefaultExpression!.AsOmniExpression()
            },
            Parser.Teradata.ColumnAttributeType.NotNull => new Omni.Ast.ColumnConstraint(TextRange)
            {
                Type = Omni.ColumnConstraintType.Nullability,
                NotNull = true
            },
            Parser.Teradata.ColumnAttributeType.Null => new Omni.Ast.ColumnConstraint(TextRange)
            {
                Type = Omni.ColumnConstraintType.Nullability,
                NotNull = false
            },
            Parser.Teradata.ColumnAttributeType.Constraint => ConstraintType() switch
            {
                Parser.Teradata.ColumnConstraintType.Unique => new Omni.Ast.ColumnConstraint(TextRange)
                {
                    Type = Omni.ColumnConstraintType.Unique
                },
                Parser.Teradata.ColumnConstraintType.PrimaryKey => new Omni.Ast.ColumnConstraint(TextRange)
                {
                    Type = Omni.ColumnConstraintType.PrimaryKey
                },
                Parser.Teradata.ColumnConstraintType.Check => new Omni.Ast.ColumnConstraint(TextRange)
                {
                    Type = Omni.ColumnConstraintType.Check,
                    CheckExpression = CheckExpression!.AsOmniExpression()
                },
                Parser.Teradata.ColumnConstraintType.Referential => new Omni.Ast.ColumnConstraint(TextRange)
                {
                    Type = Omni.ColumnConstraintType.Referential,
                    References = new Omni.Ast.ColumnReferencesClause(ReferencesClause!.TextRange)
                    {
                        ReferencedTable = ReferencesClause.Expression.ToOmniFullName(),
                        CheckOption = ReferencesClause.GetNullableFlag(),
                        ReferencedColumn = ReferencesClause.Arguments.First().ToOmniIdentifier()
                    }
                },
                _ => throw new NotImplementedException()
            },
            _ => throw new NotImplementedException()
        };
    }

    /// <summary>
    /// ValueKeyword and the generated, default, temporal qualifier and temporal dimension kinds are
    /// plain stored values. They are read and written through these accessor pairs, and neither
    /// conversion method consults them.
    /// </summary>
    internal Parser.Teradata.ValueKeyword ValueKeyword()
    {
        return _valueKeyword;
    }

    internal void SetValueKeyword(Parser.Teradata.ValueKeyword value)
    {
        _valueKeyword = value;
    }

    /// <summary>
    /// Both conversion methods switch on this value, so it decides which of them can succeed. For
    /// example, NotNull converts only through ToOmniColumnConstraint and throws in
    /// ToOmniColumnAttribute.
    /// </summary>
    internal Parser.Teradata.ColumnAttributeType AttributeType()
    {
        return _attributeType;
    }

    internal void SetAttributeType(Parser.Teradata.ColumnAttributeType value)
    {
        _attributeType = value;
    }

    internal Parser.Teradata.GeneratedType GeneratedType()
    {
        return _generatedType;
    }

    internal void SetGeneratedType(Parser.Teradata.GeneratedType value)
    {
        _generatedType = value;
    }

    internal Parser.Teradata.DefaultType DefaultType()
    {
        return _defaultType;
    }

    internal void SetDefaultType(Parser.Teradata.DefaultType value)
    {
        _defaultType = value;
    }

    /// <summary>
    /// Consulted only when AttributeType is Constraint, to choose among Unique, PrimaryKey, Check
    /// and Referential.
    /// </summary>
    internal Parser.Teradata.ColumnConstraintType ConstraintType()
    {
        return _constraintType;
    }

    internal void SetConstraintType(Parser.Teradata.ColumnConstraintType value)
    {
        _constraintType = value;
    }

    internal Parser.Teradata.TemporalQualifierKind TemporalQualifier()
    {
        return _temporalQualifier;
    }

    internal void SetTemporalQualifier(Parser.Teradata.TemporalQualifierKind value)
    {
        _temporalQualifier = value;
    }

    internal Parser.Teradata.TemporalDim TemporalDim()
    {
        return _temporalDim;
    }

    internal void SetTemporalDim(Parser.Teradata.TemporalDim value)
    {
        _temporalDim = value;
    }

    [Child]
    internal StringLiteral2? DataType
    {
        get => _dataType;
        set
        {
            _dataType = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StringLiteral2? TitleNode
    {
        get => _titleNode;
        set
        {
            _titleNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StringLiteral2? FormatNode
    {
        get => _formatNode;
        set
        {
            _formatNode = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Read by both conversions when the attribute type is Default, and it must be non-null then.
    /// </summary>
    [Child]
    internal Expression? DefaultExpression
    {
        get => _defaultExpression;
        set
        {
            _defaultExpression = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Read by ToOmniColumnAttribute when the attribute type is CharacterSet, and it must be
    /// non-null then.
    /// </summary>
    [Child]
    internal IdentifierNode? CharacterSetName
    {
        get => _characterSetName;
        set
        {
            _characterSetName = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Must be non-null when a Check constraint is converted.
    /// </summary>
    [Child]
    internal Expression? CheckExpression
    {
        get => _checkExpression;
        set
        {
            _checkExpression = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Must be non-null when a Referential constraint is converted, and its Arguments must hold at
    /// least one entry.
    /// </summary>
    [Child]
    internal NullableOptionNode? ReferencesClause
    {
        get => _referencesClause;
        set
        {
            _referencesClause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression? CaseSpecific
    {
        get => _caseSpecific;
        set
        {
            _caseSpecific = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression? NotCaseSpecific
    {
        get => _notCaseSpecific;
        set
        {
            _notCaseSpecific = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Optional; copied into the result only for the Default constraint.
    /// </summary>
    [Child]
    internal IdentifierNode? ConstraintName
    {
        get => _constraintName;
        set
        {
            _constraintName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IntegerLiteralNode? Identity
    {
        get => _identity;
        set
        {
            _identity = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierNode? AliasName
    {
        get => _aliasName;
        set
        {
            _aliasName = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Both lists are created on first read with this node as their owner. AcceptChildren reads
    /// them, so a traversal always allocates them.
    /// </summary>
    [Child]
    internal OwnedList<Expression> Options
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _options ??= new OwnedList<Expression>(this);
    }

    [Child]
    internal OwnedList<SequenceOptions2> Constraints
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _constraints ??= new OwnedList<SequenceOptions2>(this);
    }

    public override string NodeName => StringResolver.GetString(-322532133);

    /// <summary>
    /// Visits the single children first, in property declaration order, skipping any that are null.
    /// It then visits every non-null entry of Options and then of Constraints, and finally the base
    /// class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DataType != null) visitor.Visit(DataType);
        if (TitleNode != null) visitor.Visit(TitleNode);
        if (FormatNode != null) visitor.Visit(FormatNode);
        if (DefaultExpression != null) visitor.Visit(DefaultExpression);
        if (CharacterSetName != null) visitor.Visit(CharacterSetName);
        if (CheckExpression != null) visitor.Visit(CheckExpression);
        if (ReferencesClause != null) visitor.Visit(ReferencesClause);
        if (CaseSpecific != null) visitor.Visit(CaseSpecific);
        if (NotCaseSpecific != null) visitor.Visit(NotCaseSpecific);
        if (ConstraintName != null) visitor.Visit(ConstraintName);
        if (Identity != null) visitor.Visit(Identity);
        if (AliasName != null) visitor.Visit(AliasName);
        if (Options != null)
            foreach (var child in Options)
            {
                if (child != null) visitor.Visit(child);
            }

        if (Constraints != null)
            foreach (var child in Constraints)
            {
                if (child != null) visitor.Visit(child);
            }

        base.AcceptChildren(ref visitor);
    }
}
