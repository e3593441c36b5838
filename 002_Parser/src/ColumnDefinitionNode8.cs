/*
 * Syntax node for one column definition. It owns a name, a data type and an ordered list of column
 * options, and BuildColumnDefinition turns them into a ColumnDefinition for the Omni tree. Options
 * are split by option type: the first Default option becomes a default attribute, the five
 * constraint kinds become constraints, and any other kind is left out of the result. Child setters
 * and the option list record this node as parent. AcceptChildren visits the name, then the type,
 * then the options.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;

internal sealed class ColumnDefinitionNode8 : AstNode
{
    /// <summary>
    /// Stays null until ColumnOptions is first read, so a node without options allocates no list.
    /// </summary>
    private OwnedList<ColumnConstraintNode2>? myColumnOptions;
    private IdentifierExpression myColumnName;
    private DataTypeNode myDataType;

    public ColumnDefinitionNode8(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// ColumnName and DataType are dereferenced without a null check, so both must be set before
    /// this is called.
    /// </summary>
    internal ColumnDefinition BuildColumnDefinition()
    {
        var attributes = new List<ColumnAttribute>();
        // Only the first option of type Default is used; any later Default option in the same list
        // is ignored.
        var defaultValue = ColumnOptions
            .FirstOrDefault(option => option.GetOptionType() == Parser.Db2.ColumnOptionType.Default)?
            .DefaultValue;
        if (defaultValue is not null)
        {
            attributes.Add(new ColumnAttribute(defaultValue.TextRange)
            {
                Type = ColumnAttributeType.Default,
                DefaultExpression = defaultValue.Operand.AsOmniExpression(),
            });
        }

        // Constraints keep the list order. For options [Nullability, Default, Unique], the result
        // has two constraints and one Default attribute.
        return new ColumnDefinition(TextRange)
        {
            Name = ColumnName.ToOmniIdentifier(),
            DataType = DataType.ToDefinition(),
            Constraints = ColumnOptions
                .Where(IsConstraintOption)
                .Select(option => option.ToOmniConstraint())
                .ToArray(),
            Attributes = attributes.ToArray(),
        };
    }

    [Child] internal IdentifierExpression ColumnName
    {
        get => myColumnName;
        set
        {
            myColumnName = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal DataTypeNode DataType
    {
        get => myDataType;
        set
        {
            myDataType = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OwnedList<ColumnConstraintNode2> ColumnOptions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => myColumnOptions ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322511035);

    public override void AcceptChildren<Visitor>(ref Visitor visitor)
    {
        {
            var child = ColumnName;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = DataType;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = ColumnOptions;
            if (child is not null)
            {
                foreach (var option in child)
                {
                    if (option is not null) visitor.Visit(option);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }

    /// <summary>
    /// Passed as a method group to the Where in BuildColumnDefinition; Default and any type outside
    /// these five give false.
    /// </summary>
    internal static bool IsConstraintOption(ColumnConstraintNode2 option)
    {
        return option.GetOptionType() is Parser.Db2.ColumnOptionType.CheckConstraint
            or Parser.Db2.ColumnOptionType.Nullability
            or Parser.Db2.ColumnOptionType.PrimaryKeyConstraint
            or Parser.Db2.ColumnOptionType.ReferencesConstraint
            or Parser.Db2.ColumnOptionType.UniqueConstraint;
    }
} // class ColumnDefinitionNode8
