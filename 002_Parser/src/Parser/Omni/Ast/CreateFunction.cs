/*
 * Models a create-function statement and the items that follow its signature. CreateFunction owns
 * the name, parameters, return type or return variable, body statements, option items,
 * returns-table items and prefix clauses, and each node-typed child is linked to it as it is
 * initialized. CreateFunctionItem is one option entry: FunctionItemType says which option it is,
 * and its child slots hold that option's parts, such as a language name, a dollar-quoted
 * definition or transform items. Traversal runs from the statement down through its items, with
 * each node visiting its own set children and then its base class's.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    /// <summary>
    /// Form of the create keyword sequence, recorded on CreateFunction.Type; it is a plain value
    /// and takes no part in traversal.
    /// </summary>
    public enum CreateFunctionType
    {
        Default,
        OrReplace,
        Temp,
        TempReplace,
        TemporaryReplace,
        Unique
    }

    /// <summary>
    /// Tag for a CreateFunctionItem telling which option the item represents.
    /// </summary>
    public enum CreateFunctionItemType
    {
        Transform,
        LanguageName,
        Windows,
        Immutable,
        Stable,
        Volatile,
        Leakproof,
        NotLeakproof,
        CalledOnNullInput,
        ReturnsNullOnNullInput,
        Parallel,
        Cost,
        Rows,
        Support,
        Set,
        AddSet,
        RemoveSet,
        ExternalSecurity,
        NotExternalSecurity,
        SecurityInvoker,
        SecurityDefiner,
        IntervalS,
        ArgumentDefaultValue
    }

    public class CreateFunction : ObjectDeclaration
    {

        public CreateFunction(TextRange textRange)
            : base(textRange)
        {
        }
        [Child]
        public FullName Name { get { return field; } init { field = value; value?.SetParentNode(this); } }
        /// <summary>
        /// Parameters, CreateFunctionItems and ReturnsTableItems default to empty arrays, while
        /// BodyStatements has no default and stays null when not initialized; AcceptChildren
        /// handles both cases.
        /// </summary>
        [Child]
        public ParameterDeclaration[] Parameters { get { return field; } init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } } = [];

        [Child]
        public Statement[] BodyStatements { get { return field; } set { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } }
        [Child]
        public Identifier ReturnVariable { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public DataTypeDefinition ReturnType { get; init { field = value; value?.SetParentNode(this); } }

        public Parser.Omni.CreateFunctionType Type { get; set; }

        [Child]
        public CreateFunctionItem[] CreateFunctionItems { get { return field; } init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } } = [];

        [Child]
        public ReturnsTableItem[] ReturnsTableItems { get { return field; } init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } } = [];

        /// <summary>
        /// Its init accessor calls SetParentNode on the clauses, and AcceptChildren visits them,
        /// last among this node's children.
        /// </summary>
        [Child]
        public FunctionClause[] PrefixClauses { get { return field; } init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } } = [];

        /// <summary>
        /// Dereferences Name, so it must be set before the object name is asked for.
        /// </summary>
        public override Meta.FullyQualifiedName GetObjectName()
            => this.Name.FullName2;

        public override string NodeName => $"Create Function";

        /// <summary>
        /// The order differs from declaration order: Name, ReturnVariable and ReturnType come
        /// first, then parameters, body statements, option items, returns-table items and prefix
        /// clauses, then the base class's children. Each array is walked in its own order and null
        /// entries are skipped. A visitor therefore sees the return type before the parameters.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.Name is not null)
            { visitor.Visit(this.Name); }
            if (this.ReturnVariable is not null)
            { visitor.Visit(this.ReturnVariable); }
            if (this.ReturnType is not null)
            { visitor.Visit(this.ReturnType); }
            if (this.Parameters is not null)
            {
                foreach (var c in this.Parameters)
                {
                    if (c is not null)
                    { visitor.Visit(c); }
                }
            }
            if (this.BodyStatements is not null)
            {
                foreach (var n in this.BodyStatements)
                {
                    if (n is not null)
                    { visitor.Visit(n); }
                }
            }
            if (this.CreateFunctionItems is not null)
            {
                foreach (var x in this.CreateFunctionItems)
                {
                    if (x is not null)
                    { visitor.Visit(x); }
                }
            }
            if (this.ReturnsTableItems is not null)
            {
                foreach (var as_ in this.ReturnsTableItems)
                {
                    if (as_ is not null)
                    { visitor.Visit(as_); }
                }
            }
            if (this.PrefixClauses is not null)
            {
                foreach (var do_ in this.PrefixClauses)
                {
                    if (do_ is not null)
                    { visitor.Visit(do_); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    public sealed class CreateFunctionItem : FunctionItem
    {
        public CreateFunctionItem(TextRange textRange)
            : base(textRange)
        {
        }

        [Child]
        public Identifier ArgumentName { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public DataTypeDefinition ArgumentType { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public Expression DefaultExpression { get; init { field = value; value?.SetParentNode(this); } }
        /// <summary>
        /// Holds a ParameterDeclaration node and is separate from FunctionItemType, which is the
        /// item's tag.
        /// </summary>
        [Child]
        public ParameterDeclaration Type { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public FullName LanguageName { get; init { field = value; value?.SetParentNode(this); } }

        [Child]
        public DollarQuotedStringLiteral Definition { get; init { field = value; value?.SetParentNode(this); } }

        [Child]
        public StringLiteral LinkSymbol { get; init { field = value; value?.SetParentNode(this); } }

        [Child]
        public StringLiteral ObjFile { get; init { field = value; value?.SetParentNode(this); } }

        /// <summary>
        /// Plain tag that is never visited; nothing in this class ties it to which child slots are
        /// filled.
        /// </summary>
        public CreateFunctionItemType FunctionItemType { get; init { field = value; } }

        [Child]
        public TransformItem[] Items { get; init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } }

        public override string NodeName => $"Create Function Item";

        /// <summary>
        /// Visits the single-valued slots in declaration order, then each transform item, then the
        /// base class's children; Items has no default, so a null array is simply skipped.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.ArgumentName is not null)
            { visitor.Visit(this.ArgumentName); }
            if (this.ArgumentType is not null)
            { visitor.Visit(this.ArgumentType); }
            if (this.DefaultExpression is not null)
            { visitor.Visit(this.DefaultExpression); }
            if (this.Type is not null)
            { visitor.Visit(this.Type); }
            if (this.LanguageName is not null)
            { visitor.Visit(this.LanguageName); }
            if (this.Definition is not null)
            { visitor.Visit(this.Definition); }
            if (this.LinkSymbol is not null)
            { visitor.Visit(this.LinkSymbol); }
            if (this.ObjFile is not null)
            { visitor.Visit(this.ObjFile); }
            if (this.Items is not null)
            {
                foreach (var c in this.Items)
                {
                    if (c is not null)
                    { visitor.Visit(c); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
