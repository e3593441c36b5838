/*
 * A Db2 table constraint: its kind, the optional constraint name, the key columns of a PRIMARY KEY or UNIQUE, the condition of a CHECK, the columns and reference of a FOREIGN KEY, and the constraint options.
 */
using System.Linq;
using Parser.Base;
using Parser.Db2;

/// <summary>
/// Holds the slots every constraint form could use; the kind stored by SetConstraintType picks
/// which of them ToOmniConstraint reads, and nothing checks that the matching slot was filled, so
/// the parser must keep kind and children consistent.
/// </summary>
internal sealed class TableConstraintNode2 : AstNode
{
    /// <summary>
    /// Stays at the default value of TableConstraintType until SetConstraintType runs, so a node
    /// whose kind was never set converts only if that default has a branch in ToOmniConstraint.
    /// </summary>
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

    /// <summary>
    /// Each child setter stores the value and parents it to this node; the child it replaces is
    /// left untouched, and null only empties the slot.
    /// </summary>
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

    /// <summary>
    /// Created on first read, so the getter never returns null; AcceptChildren reads it on every
    /// traversal, so even a CHECK or FOREIGN KEY node ends up with an empty list.
    /// </summary>
    [Child]
    internal OwnedList<IdentifierExpression> KeyColumns => _keyColumns ??= new OwnedList<IdentifierExpression>(this);

    /// <summary>
    /// A null CheckCondition, or one with no Values, gives a CHECK constraint with a null
    /// CheckExpression rather than an error.
    /// </summary>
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

    /// <summary>
    /// ToOmniConstraint calls AsOmniForeignKey on this with no null test, so a FOREIGN KEY node
    /// needs it set.
    /// </summary>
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

    /// <summary>
    /// Only traversal reads the options; ToOmniConstraint leaves them out of the Omni constraint.
    /// </summary>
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

    /// <summary>
    /// The Omni constraint of this kind: key columns for PRIMARY KEY and UNIQUE, the first
    /// condition of a CHECK, the columns and reference of a FOREIGN KEY. Other kinds throw.
    /// </summary>
    internal Parser.Omni.Ast.TableConstraint ToOmniConstraint()
        => GetConstraintType() switch
        {
            TableConstraintType.PrimaryKey or TableConstraintType.Unique => new Parser.Omni.Ast.TableConstraint(TextRange)
            {
                Name = Name?.ToOmniIdentifier(),
                Type = GetConstraintType() == TableConstraintType.PrimaryKey ? Parser.Omni.TableConstraintType.PrimaryKey : Parser.Omni.TableConstraintType.Unique,
                KeyColumns = KeyColumns.Select(x => new Parser.Omni.Ast.DescendableExpression(x.TextRange) { Expressions = new Parser.Omni.Ast.Expression[] { x.ToOmniIdentifier() } }).ToArray()
            },
            TableConstraintType.Check => new Parser.Omni.Ast.TableConstraint(TextRange)
            {
                Name = Name?.ToOmniIdentifier(),
                Type = Parser.Omni.TableConstraintType.Check,
                CheckExpression = CheckCondition?.Values.FirstOrDefault()?.AsOmniExpression()
            },
            TableConstraintType.ForeignKey => new Parser.Omni.Ast.TableConstraint(TextRange)
            {
                Name = Name?.ToOmniIdentifier(),
                Type = Parser.Omni.TableConstraintType.ForeignKey,
                ForeignKey = ColumnsAndReference.AsOmniForeignKey()
            },
            _ => throw new NotImplementedException()
        };

    public override string NodeName => nameof(TableConstraintNode2);

    /// <summary>
    /// Visits the name, the key columns (skipping null entries), the check condition, the foreign
    /// key and the options in that order, then runs the base walk.
    /// </summary>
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
