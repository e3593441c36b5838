/*
 * Records the characteristics of a routine definition. It holds boolean flags, plus enum settings
 * for determinism, data access, null-input handling, security contexts and compression. It also
 * holds optional single children such as the return type, language, external and assembly names,
 * cost and rows estimates, and the body name and definition, along with three ordered lists for
 * parameters, options and clauses. Flags and enums are plain fields behind get/set methods and
 * never reach a visitor. Each single child records this node as its parent when assigned, each
 * list is created on first read, and AcceptChildren visits the single children in declaration
 * order, then parameters, options and clauses.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class FunctionOptions : Statement
{
    private bool isSchemaBound;
    private bool isInlined;
    private bool isParallelEnabled;
    /// <summary>
    /// isReturnsNullOnNull, isCalledOnNullInput and nullInputKind are three independent fields.
    /// Setting one leaves the others unchanged, so code that reads null-input behaviour has to pick
    /// which of them to consult.
    /// </summary>
    private bool isReturnsNullOnNull;
    private bool isEncrypted;
    private Determinism determinism;
    private SqlDataAccess sqlDataAccess;
    private NullInputKind nullInputKind;
    /// <summary>
    /// Execution, owner and invoker contexts are three separate SecurityContext fields, and each
    /// can hold a different value.
    /// </summary>
    private SecurityContext executionContext;
    private SecurityContext ownerContext;
    private ForCompress forCompress;
    private SecurityContext invokerContext;
    private bool isCalledOnNullInput;
    /// <summary>
    /// The lists stay null until their property is first read, which lets AcceptChildren skip lists
    /// that were never used without allocating them.
    /// </summary>
    private OwnedList<FlaggedTriple> parameters;
    private OwnedList<ColumnDefinitionNode3> options;
    private OwnedList<FunctionMappingItem> clauses;
    /// <summary>
    /// ReturnType and ResultType are separate children of the same type. Both can be set at once
    /// and both are visited, the return type first.
    /// </summary>
    private QualifiedNameExpression returnType;
    private IdentifierNode languageName;
    private IdentifierNode externalName;
    private QualifiedNameExpression assemblyName;
    /// <summary>
    /// CostExpression, RowsExpression and CpuExpression are general expressions; nothing here
    /// restricts them to numbers.
    /// </summary>
    private Expression costExpression;
    private Expression rowsExpression;
    /// <summary>
    /// OwnerName and BodyName are both DataTypeNode2 children; the visitor reaches OwnerName right
    /// after RowsExpression and BodyName right after SchemaName.
    /// </summary>
    private DataTypeNode2 ownerName;
    private IdentifierNode schemaName;
    private DataTypeNode2 bodyName;
    /// <summary>
    /// The body text is kept as a StringLiteral2 child, apart from BodyName.
    /// </summary>
    private StringLiteral2 bodyDefinition;
    private IdentifierNode entryName;
    private QualifiedNameExpression resultType;
    private Expression cpuExpression;
    /// <summary>
    /// MemoryType is the last single child visited, just before the three lists.
    /// </summary>
    private QualifiedNameExpression memoryType;

    internal bool GetIsSchemaBound() => isSchemaBound;
    internal void SetIsSchemaBound(bool value) => isSchemaBound = value;
    internal bool GetIsInlined() => isInlined;
    internal void SetIsInlined(bool value) => isInlined = value;
    internal bool GetIsParallelEnabled() => isParallelEnabled;
    internal void SetIsParallelEnabled(bool value) => isParallelEnabled = value;
    internal bool GetIsReturnsNullOnNull() => isReturnsNullOnNull;
    internal void SetIsReturnsNullOnNull(bool value) => isReturnsNullOnNull = value;
    internal bool GetIsEncrypted() => isEncrypted;
    internal void SetIsEncrypted(bool value) => isEncrypted = value;
    internal Determinism GetDeterminism() => determinism;
    internal void SetDeterminism(Determinism value) => determinism = value;
    internal SqlDataAccess GetSqlDataAccess() => sqlDataAccess;
    internal void SetSqlDataAccess(SqlDataAccess value) => sqlDataAccess = value;
    internal NullInputKind GetNullInputKind() => nullInputKind;
    internal void SetNullInputKind(NullInputKind value) => nullInputKind = value;
    internal SecurityContext GetExecutionContext() => executionContext;
    internal void SetExecutionContext(SecurityContext value) => executionContext = value;
    internal SecurityContext GetOwnerContext() => ownerContext;
    internal void SetOwnerContext(SecurityContext value) => ownerContext = value;
    internal ForCompress GetForCompress() => forCompress;
    internal void SetForCompress(ForCompress value) => forCompress = value;
    internal SecurityContext GetInvokerContext() => invokerContext;
    internal void SetInvokerContext(SecurityContext value) => invokerContext = value;
    internal bool GetIsCalledOnNullInput() => isCalledOnNullInput;
    internal void SetIsCalledOnNullInput(bool value) => isCalledOnNullInput = value;

    [Child]
    internal QualifiedNameExpression ReturnType
    {
        get => returnType;
        set
        {
            returnType = value;
            // Each setter only links the new child; reassigning a property leaves the previous
            // child's parent link as it was.
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierNode LanguageName
    {
        get => languageName;
        set
        {
            languageName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierNode ExternalName
    {
        get => externalName;
        set
        {
            externalName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedNameExpression AssemblyName
    {
        get => assemblyName;
        set
        {
            assemblyName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Expression CostExpression
    {
        get => costExpression;
        set
        {
            costExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Expression RowsExpression
    {
        get => rowsExpression;
        set
        {
            rowsExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal DataTypeNode2 OwnerName
    {
        get => ownerName;
        set
        {
            ownerName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierNode SchemaName
    {
        get => schemaName;
        set
        {
            schemaName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal DataTypeNode2 BodyName
    {
        get => bodyName;
        set
        {
            bodyName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal StringLiteral2 BodyDefinition
    {
        get => bodyDefinition;
        set
        {
            bodyDefinition = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierNode EntryName
    {
        get => entryName;
        set
        {
            entryName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedNameExpression ResultType
    {
        get => resultType;
        set
        {
            resultType = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Expression CpuExpression
    {
        get => cpuExpression;
        set
        {
            cpuExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedNameExpression MemoryType
    {
        get => memoryType;
        set
        {
            memoryType = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<FlaggedTriple> Parameters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => parameters ??= new(this);
    }
    [Child]
    internal OwnedList<ColumnDefinitionNode3> Options
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => options ??= new(this);
    }
    [Child]
    internal OwnedList<FunctionMappingItem> Clauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => clauses ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322514518);

    public FunctionOptions(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Example: with ReturnType, LanguageName, one parameter and one clause set, a visitor sees the
    /// return type, the language name, the parameter, the clause, then the base children. The
    /// boolean flags and enums are never visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (returnType != null)
            visitor.Visit(returnType);
        if (languageName != null)
            visitor.Visit(languageName);
        if (externalName != null)
            visitor.Visit(externalName);
        if (assemblyName != null)
            visitor.Visit(assemblyName);
        if (costExpression != null)
            visitor.Visit(costExpression);
        if (rowsExpression != null)
            visitor.Visit(rowsExpression);
        if (ownerName != null)
            visitor.Visit(ownerName);
        if (schemaName != null)
            visitor.Visit(schemaName);
        if (bodyName != null)
            visitor.Visit(bodyName);
        if (bodyDefinition != null)
            visitor.Visit(bodyDefinition);
        if (entryName != null)
            visitor.Visit(entryName);
        if (resultType != null)
            visitor.Visit(resultType);
        if (cpuExpression != null)
            visitor.Visit(cpuExpression);
        if (memoryType != null)
            visitor.Visit(memoryType);
        // Null entries in any of the three lists are skipped instead of being passed to the
        // visitor.
        if (parameters != null)
            foreach (var child in parameters)
                if (child != null)
                    visitor.Visit(child);
        if (options != null)
            foreach (var child in options)
                if (child != null)
                    visitor.Visit(child);
        if (clauses != null)
            foreach (var child in clauses)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
