/*
 * Nodes for JSON functions, their clauses and JSON storage options. Each node keeps its child
 * nodes in typed properties and its flags or enum values in plain ones. Child properties are
 * marked [Child] and are set once through init accessors that pass the backing field to SetNode or
 * SetNodes. Bool and enum properties hold no nodes and are never visited. Each AcceptChildren
 * override hands the visitor its non-null children in the order the properties are declared,
 * walking arrays item by item, and then calls base.AcceptChildren last, so any children the base
 * class walks come after these. Classes without an override leave the walk to the base class.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast
{
    /// <summary>
    /// Holds only an enum choice and no child nodes, so it has no AcceptChildren of its own and the
    /// base walk is all a visitor gets.
    /// </summary>
    public sealed class JsonOnNullClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        public override string NodeName => nameof(JsonOnNullClause);
        public JsonOnNullType Type { get; init; }
    }

    /// <summary>
    /// Any of the three children may be null, and a visitor sees only the ones that are set, always
    /// in the order Tablespace, Storage, Value.
    /// </summary>
    public sealed class JsonParameter(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        /// <summary>
        /// The init accessor does not write the field itself but hands the backing field to SetNode
        /// by reference, so every child goes through the same path and can only be given while the
        /// object is being built.
        /// </summary>
        [Child]
        public Identifier? Tablespace { get; init => SetNode(ref field, value); }
        [Child]
        public StorageClause? Storage { get; init => SetNode(ref field, value); }
        [Child]
        public IntegerLiteral? Value { get; init => SetNode(ref field, value); }

        public override string NodeName => nameof(JsonParameter);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Tablespace is not null)
                visitor.Visit(Tablespace);

            if (Storage is not null)
                visitor.Visit(Storage);

            if (Value is not null)
                visitor.Visit(Value);

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// A list wrapper: a null or empty Items array visits nothing, and a null entry is skipped
    /// without stopping the loop, so an array of a, null, b yields visits to a and then b.
    /// </summary>
    public sealed class JsonParameters(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        /// <summary>
        /// Arrays go through SetNodes rather than SetNode, the same by-reference pattern used for
        /// single children.
        /// </summary>
        [Child]
        public JsonParameter[]? Items { get; init => SetNodes(ref field, value); }

        public override string NodeName => nameof(JsonParameters);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Items is not null)
            {
                foreach(var child in Items)
                {
                    if (child is not null)
                        visitor.Visit(child);
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Items are AliasedExpression nodes, and the visitor is handed each whole item in array order
    /// rather than its parts.
    /// </summary>
    public sealed class JsonPassingClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public AliasedExpression[]? Items { get; init => SetNodes(ref field, value); }

        public override string NodeName => nameof(JsonPassingClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Items is not null)
            {
                foreach (var child in Items)
                {
                    if (child is not null)
                        visitor.Visit(child);
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Derives from BaseFunctionExpression, so after this node's own children the call to
    /// base.AcceptChildren may walk further children held by that base.
    /// </summary>
    public sealed class JsonQueryFunction(Parser.Base.TextRange textRange) : BaseFunctionExpression(textRange)
    {
        [Child]
        public Expression? Expression { get; init => SetNode(ref field, value); }
        [Child]
        public JsonPassingClause? Passing { get; init => SetNode(ref field, value); }
        [Child]
        public JsonQueryReturningClause? QueryReturning { get; init => SetNode(ref field, value); }
        [Child]
        public JsonQueryWrapperClause? QueryWrapper { get; init => SetNode(ref field, value); }
        [Child]
        public JsonQueryQuotesClause? QueryQuotes { get; init => SetNode(ref field, value); }
        [Child]
        public Expression? Path { get; init => SetNode(ref field, value); }
        /// <summary>
        /// A flag only: it is not a node and is never visited, so a visitor that needs it must read
        /// the property from this node.
        /// </summary>
        public bool FormatJson { get; init; }
        [Child]
        public JsonQueryOnErrorOrEmptyOrMismatchClause[]? OnEmptyOrErrorOrMismatchClauses { get; init => SetNodes(ref field, value); }

        public override string NodeName => nameof(JsonQueryFunction);

        /// <summary>
        /// Visit order matches declaration order: Expression, Passing, QueryReturning,
        /// QueryWrapper, QueryQuotes, Path, then each clause. For example, a call with only
        /// Expression and Path set gives exactly two visits and then the base walk.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression is not null)
                visitor.Visit(Expression);

            if (Passing is not null)
                visitor.Visit(Passing);

            if (QueryReturning is not null)
                visitor.Visit(QueryReturning);

            if (QueryWrapper is not null)
                visitor.Visit(QueryWrapper);

            if (QueryQuotes is not null)
                visitor.Visit(QueryQuotes);

            if (Path is not null)
                visitor.Visit(Path);

            if(OnEmptyOrErrorOrMismatchClauses is not null)
            {
                foreach(var child in OnEmptyOrErrorOrMismatchClauses)
                {
                    if (child is not null)
                        visitor.Visit(child);
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Has the same shape as the OrMismatch variant below. Default is the only child, while Type
    /// and Scope are plain values that a visitor must read from the node itself.
    /// </summary>
    public sealed class JsonQueryOnErrorOrEmptyClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        /// <summary>
        /// When Default is null, AcceptChildren adds nothing of its own and only
        /// base.AcceptChildren runs.
        /// </summary>
        [Child]
        public Expression? Default { get; init => SetNode(ref field, value); }
        public JsonQueryActionType Type { get; init; }
        public JsonQueryActionScope Scope { get; init; }

        public override string NodeName => nameof(JsonQueryOnErrorOrEmptyClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Default is not null)
                visitor.Visit(Default);

            base.AcceptChildren(ref visitor);
        }
    }

    public sealed class JsonQueryOnErrorOrEmptyOrMismatchClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public Expression? Default { get; init => SetNode(ref field, value); }
        public JsonQueryActionType Type { get; init; }
        public JsonQueryActionScope Scope { get; init; }

        public override string NodeName => nameof(JsonQueryOnErrorOrEmptyOrMismatchClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Default is not null)
                visitor.Visit(Default);

            base.AcceptChildren(ref visitor);
        }
    }


    /// <summary>
    /// Carries nothing beyond its text range and node name, so the node's presence in the tree is
    /// the only thing it records.
    /// </summary>
    public sealed class JsonQueryQuotesClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        public override string NodeName => nameof(JsonQueryQuotesClause);
    }

    /// <summary>
    /// DataType is the only child; Ascii and Pretty are flags that stay outside the walk.
    /// </summary>
    public sealed class JsonQueryReturningClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public DataTypeDefinition? DataType { get; init => SetNode(ref field, value); }
        public bool Ascii { get; init; }
        public bool Pretty { get; init; }

        public override string NodeName => nameof(JsonQueryReturningClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (DataType is not null)
                visitor.Visit(DataType);

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Holds a single enum value and no children, so the base walk is used.
    /// </summary>
    public sealed class JsonQueryWrapperClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        public JsonQueryWrapperType Type { get; init; }

        public override string NodeName => nameof(JsonQueryWrapperClause);
    }

    /// <summary>
    /// VarcharSize is an Expression rather than a number, so a size is walked like any other
    /// expression. When it is null, Type alone describes the clause.
    /// </summary>
    public sealed class JsonReturningClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public Expression? VarcharSize { get; init => SetNode(ref field, value); }
        public JsonReturningType Type { get; init; }

        public override string NodeName => nameof(JsonReturningClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (VarcharSize is not null)
                visitor.Visit(VarcharSize);

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Walks LobSegname, then the JsonParameters node, then each non-null column identifier in
    /// array order.
    /// </summary>
    public sealed class JsonStorageClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public Identifier? LobSegname { get; init => SetNode(ref field, value); }
        [Child]
        public JsonParameters? JsonParameters { get; init => SetNode(ref field, value); }
        [Child]
        public Identifier[]? Columns { get; init => SetNodes(ref field, value); }

        public override string NodeName => nameof(JsonStorageClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (LobSegname is not null)
                visitor.Visit(LobSegname);

            if (JsonParameters is not null)
                visitor.Visit(JsonParameters);

            if(Columns is not null)
            {
                foreach(var column in Columns)
                {
                    if (column is not null)
                        visitor.Visit(column);
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Path is a StringLiteral here, unlike the Expression path of the function nodes, so this node
    /// can only hold a literal path.
    /// </summary>
    public sealed class JsonTable(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public Expression? Expression { get; init => SetNode(ref field, value); }
        [Child]
        public StringLiteral? Path { get; init => SetNode(ref field, value); }
        [Child]
        public JsonColumnsClause? ColumnsClause { get; init => SetNode(ref field, value); }
        /// <summary>
        /// FormatJson and IsKeyValueShape are flags and are never visited.
        /// </summary>
        public bool FormatJson { get; init; }
        public bool IsKeyValueShape { get; init; }
        [Child]
        public JsonTableOnErrorOrEmptyClause[]? OnErrorOrEmpty { get; init => SetNodes(ref field, value); }

        public override string NodeName => nameof(JsonTable);

        /// <summary>
        /// Walk order: Expression, Path, ColumnsClause, then the OnErrorOrEmpty clauses in array
        /// order, with nulls skipped at every step.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression is not null)
                visitor.Visit(Expression);

            if (Path is not null)
                visitor.Visit(Path);

            if (ColumnsClause is not null)
                visitor.Visit(ColumnsClause);

            if(OnErrorOrEmpty is not null)
            {
                foreach (var child in OnErrorOrEmpty)
                {
                    if (child is not null)
                        visitor.Visit(child);
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Unlike the query and value variants it has no Default child, only Type and Scope, so it
    /// needs no AcceptChildren override.
    /// </summary>
    public sealed class JsonTableOnErrorOrEmptyClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        public JsonTableActionType Type { get; init; }
        public JsonTableActionScope Scope { get; init; }

        public override string NodeName => nameof(JsonTableOnErrorOrEmptyClause);
    }

    /// <summary>
    /// Mirrors JsonQueryFunction without the wrapper and quotes clauses. It visits Expression,
    /// Passing, ValueReturning, Path, then each clause, and then the BaseFunctionExpression walk.
    /// </summary>
    public sealed class JsonValueFunction(Parser.Base.TextRange textRange) : BaseFunctionExpression(textRange)
    {
        [Child]
        public Expression? Expression { get; init => SetNode(ref field, value); }
        [Child]
        public JsonPassingClause? Passing { get; init => SetNode(ref field, value); }
        [Child]
        public JsonValueReturningClause? ValueReturning { get; init => SetNode(ref field, value); }
        [Child]
        public Expression? Path { get; init => SetNode(ref field, value); }
        public bool FormatJson { get; init; }
        [Child]
        public JsonValueOnErrorOrEmptyOrMismatchClause[]? OnEmptyOrErrorOrMismatchClauses { get; init => SetNodes(ref field, value); }

        public override string NodeName => nameof(JsonValueFunction);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression is not null)
                visitor.Visit(Expression);

            if (Passing is not null)
                visitor.Visit(Passing);

            if (ValueReturning is not null)
                visitor.Visit(ValueReturning);

            if (Path is not null)
                visitor.Visit(Path);

            if(OnEmptyOrErrorOrMismatchClauses is not null)
            {
                foreach(var child in OnEmptyOrErrorOrMismatchClauses)
                {
                    if (child is not null)
                        visitor.Visit(child);
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Default is the only child node; Type and Scope are read directly and are not visited.
    /// </summary>
    public sealed class JsonValueOnErrorOrEmptyClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public Expression? Default { get; init => SetNode(ref field, value); }
        public JsonValueActionType Type { get; init; }
        public JsonValueActionScope Scope { get; init; }

        public override string NodeName => nameof(JsonValueOnErrorOrEmptyClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Default is not null)
                visitor.Visit(Default);

            base.AcceptChildren(ref visitor);
        }
    }

    public sealed class JsonValueOnErrorOrEmptyOrMismatchClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public Expression? Default { get; init => SetNode(ref field, value); }
        public JsonValueActionType Type { get; init; }
        public JsonValueActionScope Scope { get; init; }

        public override string NodeName => nameof(JsonValueOnErrorOrEmptyOrMismatchClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Default is not null)
                visitor.Visit(Default);

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Unlike JsonQueryReturningClause it has no Ascii or Pretty flags, so the data type is its
    /// only content.
    /// </summary>
    public sealed class JsonValueReturningClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public DataTypeDefinition? DataType { get; init => SetNode(ref field, value); }

        public override string NodeName => nameof(JsonValueReturningClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (DataType is not null)
                visitor.Visit(DataType);

            base.AcceptChildren(ref visitor);
        }
    }
}
