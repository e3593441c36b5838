/*
 * One column of a Teradata table, row type or RETURNS TABLE list, as TryParseTargetClause reads
 * it: the column's name, its data type, and the column attributes that follow (each a
 * ColumnDefinition3 in Constraints). The binder declares the column from ColumnName and walks
 * Constraints; the children are visited in that order. ToColumnDefinition gives the neutral
 * column: NOT NULL, NULL, DEFAULT and the constraint forms become column constraints, the casing,
 * FORMAT, TITLE, CHARACTER SET and compression forms become column attributes, and the other
 * attributes have no neutral form and are left out.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Teradata;
using Parser.Base;

internal sealed class ColumnDefinitionNode3 : AstNode
{
    private IdentifierNode? _columnName;
    private DataTypeNode2? _dataType;
    private OwnedList<ColumnDefinition3>? _constraints;

    public ColumnDefinitionNode3(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal IdentifierNode? ColumnName
    {
        get => _columnName;
        set { _columnName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal DataTypeNode2? DataType
    {
        get => _dataType;
        set { _dataType = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<ColumnDefinition3> Constraints
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _constraints ??= new OwnedList<ColumnDefinition3>(this);
    }

    internal Parser.Omni.Ast.ColumnDefinition ToColumnDefinition() => new(TextRange)
    {
        Name = ColumnName?.ToOmniIdentifier(),
        DataType = DataType?.ToDataTypeDefinition(),
        Constraints = Constraints
            .Where(c => c.AttributeType() is ColumnAttributeType.NotNull or ColumnAttributeType.Null
                or ColumnAttributeType.Default or ColumnAttributeType.Constraint)
            .Select(c => c.ToOmniColumnConstraint())
            .ToArray(),
        Attributes = Constraints
            .Where(c => c.AttributeType() is ColumnAttributeType.CaseSpecific or ColumnAttributeType.NotCaseSpecific
                or ColumnAttributeType.Format or ColumnAttributeType.Title or ColumnAttributeType.CharacterSet
                or ColumnAttributeType.NoCompress or ColumnAttributeType.Compress)
            .Select(c => c.ToOmniColumnAttribute())
            .ToArray(),
    };

    public override string NodeName => nameof(ColumnDefinitionNode3);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ColumnName is not null)
            visitor.Visit(ColumnName);
        if (DataType is not null)
            visitor.Visit(DataType);
        if (_constraints is not null)
        {
            foreach (var constraint in _constraints)
            {
                if (constraint is not null)
                    visitor.Visit(constraint);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
