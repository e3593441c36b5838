/*
 * Each class is a tree node whose child properties pass every assigned value through Parent before
 * storing it, so children are linked as the object initializer runs. Its AcceptChildren override
 * hands the non-null children to a visitor in a fixed order and then calls the base
 * implementation. Array children are checked both for null and for null elements, so a partly
 * filled tree can still be walked. Enum and bool properties record the syntax variant and are
 * never visited. UnaryExpression also computes a value, and UpdateSetItems can only be built
 * through its two factory methods.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Interfaces;

namespace Parser.Omni.Ast;

/// <summary>
/// Holds the optional routine clause and block of a trigger. The clause is visited before the
/// block, and either may be absent.
/// </summary>
public class TriggerBody(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// The init accessor stores whatever Parent returns for the value. The link is made once,
    /// during object initialization, and the property cannot be reassigned afterwards.
    /// </summary>
    [Child] public RoutineClause? RoutineClause { get; init => field = Parent(value); }

    [Child] public Block? Block { get; init => field = Parent(value); }

    public override string NodeName => nameof(TriggerBody);

    /// <summary>
    /// The visitor is passed by ref, so state a struct visitor changes in one Visit call carries
    /// into the next call and back to the caller.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (RoutineClause != null) visitor.Visit(RoutineClause);
        if (Block != null) visitor.Visit(Block);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Has no children and no data of its own; only its text range and node name set it apart.
/// </summary>
public class TriggerEditionClause(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(TriggerEditionClause);
}

public class TriggerOrderingClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public FullName[]? TriggerNames { get; init => field = Parent(value); }

    public override string NodeName => nameof(TriggerOrderingClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null array visits nothing, and null entries inside it are skipped rather than passed
        // to the visitor.
        if (TriggerNames != null) foreach (FullName child in TriggerNames) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Gathers the parts of a trigger header. The four trigger-kind properties are independent, and
/// nothing here ensures that only one of them is set.
/// </summary>
public class TriggerSource(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Type is data only: it carries no [Child] attribute and AcceptChildren never visits it.
    /// </summary>
    public TriggerType Type { get; init; }

    [Child] public FullName? TriggerName { get; init => field = Parent(value); }

    [Child] public SimpleDmlTrigger? SimpleDmlTrigger { get; init => field = Parent(value); }

    [Child] public CompoundDmlTrigger? CompoundDmlTrigger { get; init => field = Parent(value); }

    [Child] public InsteadOfDmlTrigger? InsteadOfDmlTrigger { get; init => field = Parent(value); }

    [Child] public SystemTrigger? SystemTrigger { get; init => field = Parent(value); }

    [Child] public SharingClause? SharingClause { get; init => field = Parent(value); }

    [Child] public DefaultCollationClause? DefaultCollationClause { get; init => field = Parent(value); }

    public override string NodeName => nameof(TriggerSource);

    /// <summary>
    /// The order is fixed: name first, then each non-null trigger-kind node, then the sharing
    /// clause and the collation clause.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TriggerName != null) visitor.Visit(TriggerName);
        if (SimpleDmlTrigger != null) visitor.Visit(SimpleDmlTrigger);
        if (CompoundDmlTrigger != null) visitor.Visit(CompoundDmlTrigger);
        if (InsteadOfDmlTrigger != null) visitor.Visit(InsteadOfDmlTrigger);
        if (SystemTrigger != null) visitor.Visit(SystemTrigger);
        if (SharingClause != null) visitor.Visit(SharingClause);
        if (DefaultCollationClause != null) visitor.Visit(DefaultCollationClause);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Unlike most nodes here, its properties have set accessors rather than init accessors.
/// </summary>
public sealed class TrimFunction(TextRange textRange) : BaseFunctionExpression(textRange)
{
    /// <summary>
    /// Names of the plain function forms that a TRIM without explicit characters maps to.
    /// </summary>
    public const string Ltrim = "LTRIM", Rtrim = "RTRIM", Trim = "TRIM";

    public TrimType Type { get; set; }

    /// <summary>
    /// Because this is a set accessor, the property can be reassigned after construction, and every
    /// assignment goes through Parent again.
    /// </summary>
    [Child] public Expression? CharactersToTrim { get; set => field = Parent(value); }

    [Child] public Expression? Expression { get; set => field = Parent(value); }

    public override string NodeName => nameof(TrimFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The characters to trim are always visited before the trimmed expression.
        if (CharactersToTrim != null) visitor.Visit(CharactersToTrim);
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Type selects the variant. The partition expression and the range are both optional, and each one
/// that is present is visited.
/// </summary>
public sealed class TruncateItem(TextRange textRange) : AstNode(textRange)
{
    public TruncateItemType Type { get; init; }

    [Child] public Expression? PartitionNumberExpression { get; init => field = Parent(value); }

    [Child] public Range? Range { get; init => field = Parent(value); }

    public override string NodeName => nameof(TruncateItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PartitionNumberExpression != null) visitor.Visit(PartitionNumberExpression);
        if (Range != null) visitor.Visit(Range);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class TruncateStatement(TextRange textRange) : Statement(textRange)
{
    [Child] public FullName? TableName { get; set => field = Parent(value); }

    [Child] public TruncateItem[]? TruncateItems { get; init => field = Parent(value); }

    public override string NodeName => nameof(TruncateStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null) visitor.Visit(TableName);
        // The table name comes first, then each non-null item in array order.
        if (TruncateItems != null) foreach (TruncateItem child in TruncateItems) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class TruncateTableItems(TextRange textRange) : AstNode(textRange)
{
    [Child] public FullName? TableName { get; init => field = Parent(value); }

    public override string NodeName => nameof(TruncateTableItems);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null) visitor.Visit(TableName);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class TryCastFunction(TextRange textRange) : SpecificFunction(textRange)
{
    [Child] public Expression? Expression { get; init => field = Parent(value); }

    [Child] public DataTypeDefinition? DataType { get; init => field = Parent(value); }

    public override string NodeName => nameof(TryCastFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The value is visited before the target type.
        if (Expression != null) visitor.Visit(Expression);
        if (DataType != null) visitor.Visit(DataType);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class TryConvertFunction(TextRange textRange) : SpecificFunction(textRange)
{
    [Child] public DataTypeDefinition? DataType { get; init => field = Parent(value); }

    [Child] public Expression? Expression { get; init => field = Parent(value); }

    [Child] public Expression? Style { get; init => field = Parent(value); }

    public override string NodeName => nameof(TryConvertFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // This visits the target type first, then the value, then the optional style, which is the
        // reverse of TryCastFunction's value-first order.
        if (DataType != null) visitor.Visit(DataType);
        if (Expression != null) visitor.Visit(Expression);
        if (Style != null) visitor.Visit(Style);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class TryParseFunction(TextRange textRange) : BaseFunctionExpression(textRange)
{
    [Child] public Expression? Expression { get; init => field = Parent(value); }

    [Child] public DataTypeDefinition? DataType { get; init => field = Parent(value); }

    /// <summary>
    /// UsingCulture is typed as StringLiteral, so only a literal can be stored there and not a
    /// general expression.
    /// </summary>
    [Child] public StringLiteral? UsingCulture { get; init => field = Parent(value); }

    public override string NodeName => nameof(TryParseFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) visitor.Visit(Expression);
        if (DataType != null) visitor.Visit(DataType);
        if (UsingCulture != null) visitor.Visit(UsingCulture);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class TypeDeclaration(TextRange textRange) : ItemDeclaration(textRange)
{
    [Child] public TypeDeclarationItem[]? Items { get; init => field = Parent(value); }

    public override string NodeName => nameof(TypeDeclaration);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null) foreach (TypeDeclarationItem child in Items) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// The required modifiers force callers to set Name, Type and DataType in the object initializer.
/// The null checks in AcceptChildren still guard against an explicit null.
/// </summary>
public sealed class TypeDeclarationItem(TextRange textRange) : ItemDeclaration(textRange)
{
    [Child] public required Identifier Name { get; init => field = Parent(value); }

    public required TypeDeclarationItemType Type { get; init; }

    [Child] public required DataTypeDefinition DataType { get; init => field = Parent(value); }

    /// <summary>
    /// Fields has a plain init accessor and no [Child] attribute, so its elements do not pass
    /// through Parent here. It defaults to an empty array, and AcceptChildren still visits each
    /// element.
    /// </summary>
    public FieldDeclaration[] Fields { get; init; } = [];

    public override string NodeName => nameof(TypeDeclarationItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (DataType != null) visitor.Visit(DataType);
        if (Fields != null) foreach (FieldDeclaration child in Fields) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}

public class UnaryExpression(TextRange textRange) : Expression(textRange), IEvaluatable
{
    public UnaryOperatorType OperatorType { get; init; }

    [Child] public Expression? Expression { get; init => field = Parent(value); }

    public override object? Evaluate() => OperatorType switch
    {
        UnaryOperatorType.Positive => Expression.Evaluate(),
        UnaryOperatorType.Negative => Expression switch
        {
            IntegerLiteral number => -Convert.ToInt64(number.Evaluate()),
            { } operand => -Convert.ToDouble(operand.Evaluate()),
            _ => throw new ArgumentOutOfRangeException(nameof(Expression))
        },
        _ => throw new ArgumentOutOfRangeException(nameof(OperatorType), OperatorType, null)
    };


    public override string NodeName => nameof(UnaryExpression);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Has no children of its own, so the inherited AcceptChildren is used unchanged.
/// </summary>
public sealed class Unlock(TextRange textRange) : Statement(textRange)
{
    public override string NodeName => nameof(Unlock);
}

public sealed class UnpivotClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// NullInclusion is a plain enum value and is never visited.
    /// </summary>
    public NullInclusionType NullInclusion { get; init; }
    
    [Child] public Identifier? ValueColumn { get; init => field = Parent(value); }

    [Child] public FullName? PivotColumn { get; init => field = Parent(value); }

    [Child] public FullName[]? Columns { get; init => field = Parent(value); }

    [Child] public PivotForClause? UnpivotFor { get; init => field = Parent(value); }

    [Child] public UnpivotInClause? UnpivotIn { get; init => field = Parent(value); }

    public override string NodeName => nameof(UnpivotClause);

    /// <summary>
    /// ValueColumn, PivotColumn, UnpivotFor and UnpivotIn are all visited before the Columns array,
    /// so the walk order differs from the order in which the properties are declared.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ValueColumn != null) visitor.Visit(ValueColumn);
        if (PivotColumn != null) visitor.Visit(PivotColumn);
        if (UnpivotFor != null) visitor.Visit(UnpivotFor);
        if (UnpivotIn != null) visitor.Visit(UnpivotIn);
        if (Columns != null) foreach (FullName child in Columns) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class UnpivotInClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public UnpivotInItem[]? Items { get; init => field = Parent(value); }

    public override string NodeName => nameof(UnpivotInClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null) foreach (UnpivotInItem child in Items) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class UnpivotInItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public Identifier[]? Columns { get; init => field = Parent(value); }

    [Child] public Expression[]? Constants { get; init => field = Parent(value); }

    public override string NodeName => nameof(UnpivotInItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Every column is visited before any constant. A visitor therefore sees the two lists one
        // after the other, not interleaved as pairs.
        if (Columns != null) foreach (Identifier child in Columns) if (child != null) visitor.Visit(child);
        if (Constants != null) foreach (Expression child in Constants) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class UnpivotedTable(TextRange textRange) : AstNode(textRange)
{
    [Child] public TableReference? TableReference { get; init => field = Parent(value); }

    [Child] public UnpivotClause? Clause { get; init => field = Parent(value); }

    public override string NodeName => nameof(UnpivotedTable);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The source table reference is visited before the unpivot clause that applies to it.
        if (TableReference != null) visitor.Visit(TableReference);
        if (Clause != null) visitor.Visit(Clause);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Derives from Statement, so it can stand wherever a Statement is expected. Its only child is the
/// optional edition identifier.
/// </summary>
public sealed class UnusableEditionsClause(TextRange textRange) : Statement(textRange)
{
    [Child] public Identifier? Edition { get; init => field = Parent(value); }

    public override string NodeName => nameof(UnusableEditionsClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Edition != null) visitor.Visit(Edition);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class UpdatabilityClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Type records the clause variant; only the column identifiers are visited.
    /// </summary>
    public UpdatabilityClauseType Type { get; init; }

    [Child] public Identifier[]? Columns { get; init => field = Parent(value); }

    public override string NodeName => nameof(UpdatabilityClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Columns != null) foreach (Identifier child in Columns) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class Update(TextRange textRange) : Statement(textRange)
{
    /// <summary>
    /// Multiplication is a plain flag: it is not a child and is never visited.
    /// </summary>
    public bool Multiplication { get; init; }
    
    [Child] public FromClause? From { get; init => field = Parent(value); }

    [Child] public WhereClause? Where { get; init => field = Parent(value); }

    [Child] public WithClause? With { get; init => field = Parent(value); }

    [Child] public Top? Top { get; init => field = Parent(value); }

    [Child] public RowsetFunctionLimited? Rowset { get; init => field = Parent(value); }

    [Child] public NameWithDescendants? Table { get; init => field = Parent(value); }

    [Child] public OutputClause? Output { get; init => field = Parent(value); }

    [Child] public SetClause? SetAssignments { get; init => field = Parent(value); }

    [Child] public OptionClause? Option { get; init => field = Parent(value); }

    [Child] public Identifier? AliasTableName { get; init => field = Parent(value); }

    /// <summary>
    /// Like TypeDeclarationItem.Fields, Hints has no [Child] attribute and does not pass through
    /// Parent. It defaults to an empty array, and its elements are still visited last.
    /// </summary>
    public TableHintLimited[] Hints { get; init; } = [];

    [Child] public ReturningClause? Returning { get; init => field = Parent(value); }

    public override string NodeName => nameof(Update);

    /// <summary>
    /// The visit order is fixed and does not follow declaration order: Returning is visited before
    /// AliasTableName, and the hints come after every other child.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (From != null) visitor.Visit(From);
        if (Where != null) visitor.Visit(Where);
        if (With != null) visitor.Visit(With);
        if (Top != null) visitor.Visit(Top);
        if (Rowset != null) visitor.Visit(Rowset);
        if (Table != null) visitor.Visit(Table);
        if (Output != null) visitor.Visit(Output);
        if (SetAssignments != null) visitor.Visit(SetAssignments);
        if (Option != null) visitor.Visit(Option);
        if (Returning != null) visitor.Visit(Returning);
        if (AliasTableName != null) visitor.Visit(AliasTableName);
        if (Hints != null) foreach (TableHintLimited child in Hints) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class UpdateFunction(TextRange textRange) : SpecificFunction(textRange)
{
    [Child] public FullName? Column { get; init => field = Parent(value); }

    public override string NodeName => nameof(UpdateFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The only child is the column name; a null column yields no visits.
        if (Column != null) visitor.Visit(Column);
        base.AcceptChildren(ref visitor);
    }
}

public sealed class UpdateSetItems : AstNode
{
    /// <summary>
    /// The constructor is private and the init-only properties can only be set from inside the
    /// class. As a result, every instance comes from SingleColumns or MultiColumns, each of which
    /// fills exactly one shape and leaves the other shape's properties null.
    /// </summary>
    private UpdateSetItems(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// SetScope has a public setter, so it can be changed after a factory returns. It is never
    /// visited.
    /// </summary>
    public SetScopeType SetScope { get; set; }
    
    [Child] public FullName? SingleColumn { get; init => field = Parent(value); }

    [Child] public Expression? SingleValue { get; init => field = Parent(value); }

    [Child] public Subquery? SubSelect { get; init => field = Parent(value); }

    [Child] public FullName[]? Columns { get; init => field = Parent(value); }

    [Child] public Expression[]? Values { get; init => field = Parent(value); }

    /// <summary>
    /// Builds the single column-equals-expression shape; SubSelect, Columns and Values stay null.
    /// </summary>
    public static UpdateSetItems SingleColumns(FullName columnName, Expression expression, SetScopeType setScope, TextRange textRange)
        => new(textRange) { SetScope = setScope, SingleColumn = columnName, SingleValue = expression };

    /// <summary>
    /// ToArray copies both sequences once, here, so later changes to the caller's collections do
    /// not reach the node. The column and value arrays are stored without comparing their lengths,
    /// and SingleColumn and SingleValue stay null.
    /// </summary>
    public static UpdateSetItems MultiColumns(Subquery subSelect, SetScopeType setScope, IEnumerable<FullName> columnNames, IEnumerable<Expression> values, TextRange textRange)
        => new(textRange) { SubSelect = subSelect, SetScope = setScope, Columns = columnNames.ToArray(), Values = values.ToArray() };

    public override string NodeName => nameof(UpdateSetItems);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The single-column pair is visited first, then the subquery, columns and values. Because
        // of the factories, only one of these groups is ever populated.
        if (SingleColumn != null) visitor.Visit(SingleColumn);
        if (SingleValue != null) visitor.Visit(SingleValue);
        if (SubSelect != null) visitor.Visit(SubSelect);
        if (Columns != null) foreach (FullName child in Columns) if (child != null) visitor.Visit(child);
        if (Values != null) foreach (Expression child in Values) if (child != null) visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
