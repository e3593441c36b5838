/*
 * Declares parse-tree node classes for several SQL dialects, plus one plain result container. Each
 * node keeps single children in fields whose setters make the node the new child's parent. Child
 * lists live in OwnedList instances that are created lazily and owned by the node. AcceptChildren
 * hands the visitor the single children first, then each non-null list entry, then defers to the
 * base class. SubqueryExpression and CreateFunctionStatement3 also build dialect-neutral Omni
 * objects by recursively converting their children, while ParseResultHolder only carries parsed
 * statements and related state between callers.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;

/// <summary>
/// A block node holding a name, an expression and a list of further ChildBlockNode instances, so
/// blocks can nest to any depth.
/// </summary>
internal sealed class ChildBlockNode(TextRange tr) : AstNode(tr)
{
    /// <summary>
    /// Stays null until ChildNodes is first read; the getter creates it then.
    /// </summary>
    private OwnedList<ChildBlockNode> childNodes;
    private SimpleName                firstChild;
    private SqlExpression             secondChild;

    [Child]
    internal SimpleName FirstChild
    {
        get => firstChild;
        // Stores the new child and makes this node its parent. Assigning null clears the field,
        // and no parent link is set.
        set
        {
            firstChild = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression SecondChild
    {
        get => secondChild;
        set
        {
            secondChild = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ChildBlockNode> ChildNodes
    {
        // The first read creates an empty OwnedList owned by this node, so callers can add items
        // without a null check. A list that was never filled still gets allocated on its first
        // read.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => childNodes ??= new OwnedList<ChildBlockNode>(this);
    }

    /// <summary>
    /// The display name is looked up from StringResolver by numeric id on every read, not stored in
    /// the node.
    /// </summary>
    public override string NodeName => StringResolver.GetString(-322572456);

    /// <summary>
    /// Visits FirstChild, then SecondChild, then each nested block, and only then the base class's
    /// children. Visitors that depend on order see them in this sequence.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstChild != null)
        {
            visitor.Visit(FirstChild);
        }
        if (SecondChild != null)
        {
            visitor.Visit(SecondChild);
        }
        // Reading ChildNodes here goes through the lazy getter, so the check always passes and the
        // walk leaves an empty list behind when none existed.
        if (ChildNodes != null)
        {
            foreach (ChildBlockNode child in ChildNodes)
            {
                // Null entries in the list are skipped rather than passed to the visitor.
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        // The base class's children come last, after every child declared here.
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// An expression list with a distinct flag. Only the expressions are tree children; the flag is
/// plain state.
/// </summary>
internal sealed class ExpressionListNode7(TextRange tr) : AstNode(tr)
{
    private bool                                               distinct;
    private OwnedList<Parser.Teradata.Ast.Expression> expressions;

    /// <summary>
    /// The distinct flag is read and written through methods. It is not a child, so AcceptChildren
    /// never reports it.
    /// </summary>
    internal bool GetDistinct() => distinct;

    internal void SetDistinct(bool value) => distinct = value;

    [Child]
    internal OwnedList<Parser.Teradata.Ast.Expression> Expressions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => expressions ??= new OwnedList<Parser.Teradata.Ast.Expression>(this);
    }

    public override string NodeName => StringResolver.GetString(-322560282);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expressions != null)
        {
            foreach (Parser.Teradata.Ast.Expression expression in Expressions)
            {
                if (expression != null)
                {
                    visitor.Visit(expression);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Pairs a distribution option type with an optional target name. Only the target name takes part
/// in tree walks.
/// </summary>
internal sealed class DistributionNode2(TextRange tr) : AstNode(tr)
{
    private Parser.TSQL.Base.DistributionTableOptionType distributionType;
    private SimpleName                                   distributionTarget;

    /// <summary>
    /// The option type is an enum value kept on the node, so a visitor reaches it only by reading
    /// this node directly.
    /// </summary>
    internal Parser.TSQL.Base.DistributionTableOptionType GetDistributionType() => distributionType;

    internal void SetDistributionType(Parser.TSQL.Base.DistributionTableOptionType value) => distributionType = value;

    [Child]
    internal SimpleName DistributionTarget
    {
        get => distributionTarget;
        set
        {
            distributionTarget = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322556619);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DistributionTarget != null)
        {
            visitor.Visit(DistributionTarget);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A leaf that carries only a read-only clause kind. It does not override AcceptChildren, so a walk
/// sees only what the base class visits.
/// </summary>
internal sealed class ReadOnlyClauseNode(TextRange tr) : AstNode(tr)
{
    private Parser.Db2.ReadOnlyClauseType readOnlyClause;

    internal Parser.Db2.ReadOnlyClauseType GetReadOnlyClause() => readOnlyClause;

    internal void SetReadOnlyClause(Parser.Db2.ReadOnlyClauseType value) => readOnlyClause = value;

    public override string NodeName => StringResolver.GetString(-322515800);
}

/// <summary>
/// A statement holding two independent flags and a list of names. Only the names are visited.
/// </summary>
internal sealed class ConditionalBlockStatement2(TextRange tr) : Parser.TSQL.Base.Ast.Statement(tr)
{
    private bool                  isEnabled;
    private bool                  isStrict;
    private OwnedList<SimpleName> blocks;

    internal bool GetIsEnabled() => isEnabled;

    internal void SetIsEnabled(bool value) => isEnabled = value;

    internal bool GetIsStrict() => isStrict;

    internal void SetIsStrict(bool value) => isStrict = value;

    [Child]
    internal OwnedList<SimpleName> Blocks
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => blocks ??= new OwnedList<SimpleName>(this);
    }

    public override string NodeName => StringResolver.GetString(-322556567);

    /// <summary>
    /// Visits each non-null name in list order, then the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Blocks != null)
        {
            foreach (SimpleName block in Blocks)
            {
                if (block != null)
                {
                    visitor.Visit(block);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A literal whose raw text, including its quotes, is kept by LiteralNodeBase and returned by
/// GetName.
/// </summary>
internal sealed class QuotedStringLiteral : LiteralNodeBase,
    Parser.Base.Interfaces.Ast.IStringLiteral, Parser.Base.Interfaces.Ast.ILiteral, Parser.Base.Interfaces.IEvaluatable
{
    internal QuotedStringLiteral(string text, TextRange tr) : base(text, tr)
    {
    }

    /// <summary>
    /// Evaluation yields the unquoted text from LiteralValue, not the raw token text.
    /// </summary>
    public override object Evaluate() => LiteralValue();

    /// <summary>
    /// Strips the delimiters from the raw text. Which form applies depends on whether the text
    /// starts with the resolved prefix, compared ordinally and ignoring case.
    /// </summary>
    public string LiteralValue()
    {
        if (!GetName().StartsWith(StringResolver.GetString(-322562225), StringComparison.OrdinalIgnoreCase))
        {
            // Plain form: drops one leading and one trailing character, so a 5-character text
            // becomes its middle 3. Text shorter than 2 characters makes Substring throw
            // ArgumentOutOfRangeException.
            return GetName().Substring(1, GetName().Length - 2);
        }
        // Prefixed form: drops two leading characters and one trailing one, so an 8-character text
        // yields 5 characters starting at index 2. It needs at least 3 characters.
        return GetName().Substring(2, GetName().Length - 3);
    }

    public override string NodeName => StringResolver.GetString(-322518706);
}

/// <summary>
/// A table definition with a qualified name and three independent child lists: names, quoted
/// literals and copy options.
/// </summary>
internal sealed class TableDefinitionStatement(TextRange tr) : Parser.TSQL.Base.Ast.Statement(tr)
{
    private OwnedList<SimpleName>          statements;
    private OwnedList<QuotedStringLiteral> literals;
    private OwnedList<CopyIntoOption>      references;
    private FullyQualifiedNameNode         tableName;

    [Child]
    internal FullyQualifiedNameNode TableName
    {
        get => tableName;
        set
        {
            tableName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<SimpleName> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => statements ??= new OwnedList<SimpleName>(this);
    }

    [Child]
    internal OwnedList<QuotedStringLiteral> Literals
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => literals ??= new OwnedList<QuotedStringLiteral>(this);
    }

    [Child]
    internal OwnedList<CopyIntoOption> References
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => references ??= new OwnedList<CopyIntoOption>(this);
    }

    public override string NodeName => StringResolver.GetString(-322484775);

    /// <summary>
    /// Order is the table name, then each names entry, then each literal, then each option, then
    /// the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null)
        {
            visitor.Visit(TableName);
        }
        if (Statements != null)
        {
            foreach (SimpleName statement in Statements)
            {
                if (statement != null)
                {
                    visitor.Visit(statement);
                }
            }
        }
        if (Literals != null)
        {
            foreach (QuotedStringLiteral literal in Literals)
            {
                if (literal != null)
                {
                    visitor.Visit(literal);
                }
            }
        }
        if (References != null)
        {
            foreach (CopyIntoOption reference in References)
            {
                if (reference != null)
                {
                    visitor.Visit(reference);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A window frame bound: an enum for the frame type plus an optional numeric literal for the count.
/// </summary>
internal sealed class WindowFrameBoundNode(TextRange tr) : AstNode(tr)
{
    private Parser.TSQL.Base.WindowFramePrecedingType windowFrameType;
    private NumericLiteral                            bound;

    internal Parser.TSQL.Base.WindowFramePrecedingType GetWindowFrameType() => windowFrameType;

    internal void SetWindowFrameType(Parser.TSQL.Base.WindowFramePrecedingType value) => windowFrameType = value;

    [Child]
    internal NumericLiteral Bound
    {
        get => bound;
        set
        {
            bound = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322441482);

    /// <summary>
    /// When Bound is null, only the base class's children are visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Bound != null)
        {
            visitor.Visit(Bound);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A column alteration with a table name, a target name, a list of alteration actions and a list of
/// names.
/// </summary>
internal sealed class ColumnAlterStatement(TextRange tr) : AstNode(tr)
{
    private OwnedList<AuditActionNode> columnAlters;
    private OwnedList<SimpleName>      statements;
    private FullyQualifiedNameNode     tableName;
    private SimpleName                 target;

    [Child]
    internal FullyQualifiedNameNode TableName
    {
        get => tableName;
        set
        {
            tableName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Target
    {
        get => target;
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<AuditActionNode> ColumnAlters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => columnAlters ??= new OwnedList<AuditActionNode>(this);
    }

    [Child]
    internal OwnedList<SimpleName> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => statements ??= new OwnedList<SimpleName>(this);
    }

    public override string NodeName => StringResolver.GetString(-322551882);

    /// <summary>
    /// Visits TableName and Target before the two lists, and ColumnAlters before Statements.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null)
        {
            visitor.Visit(TableName);
        }
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (ColumnAlters != null)
        {
            foreach (AuditActionNode alter in ColumnAlters)
            {
                if (alter != null)
                {
                    visitor.Visit(alter);
                }
            }
        }
        if (Statements != null)
        {
            foreach (SimpleName statement in Statements)
            {
                if (statement != null)
                {
                    visitor.Visit(statement);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Adds no members. It only forwards the text and range to NamedExpressionBase so that
/// dialect-specific text expressions share that base.
/// </summary>
internal abstract class TextExpression : NamedExpressionBase
{
    protected TextExpression(string text, TextRange tr) : base(text, tr)
    {
    }
}

/// <summary>
/// A normalize clause holding a kind enum, one source identifier and a list of further identifiers.
/// </summary>
internal sealed class NormalizeClauseNode(TextRange tr) : AstNode(tr)
{
    private Parser.Teradata.NormalizeOnType normalizeType;
    private OwnedList<IdentifierNode>       items;
    private IdentifierNode                  sourceItem;

    internal Parser.Teradata.NormalizeOnType GetNormalizeType() => normalizeType;

    internal void SetNormalizeType(Parser.Teradata.NormalizeOnType value) => normalizeType = value;

    [Child]
    internal IdentifierNode SourceItem
    {
        get => sourceItem;
        set
        {
            sourceItem = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<IdentifierNode> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => items ??= new OwnedList<IdentifierNode>(this);
    }

    public override string NodeName => StringResolver.GetString(-322619437);

    /// <summary>
    /// The source identifier is visited before the list items, and the kind enum is never visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (SourceItem != null)
        {
            visitor.Visit(SourceItem);
        }
        if (Items != null)
        {
            foreach (IdentifierNode item in Items)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A statement that wraps exactly one name. Its walk is that name followed by the base class's
/// children.
/// </summary>
internal sealed class WrapperStatement6(TextRange tr) : Parser.TSQL.Base.Ast.Statement(tr)
{
    private SimpleName inner;

    [Child]
    internal SimpleName Inner
    {
        get => inner;
        set
        {
            inner = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322556018);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null)
        {
            visitor.Visit(Inner);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A date-time literal expression that wraps a string literal and can turn it into a DateTime.
/// </summary>
internal sealed class DateTimeLiteralExpression(TextRange tr) : Parser.Teradata.Ast.Expression(tr)
{
    private StringLiteral2 literal;

    [Child]
    internal StringLiteral2 Literal
    {
        get => literal;
        set
        {
            literal = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Takes the literal's LiteralValue and parses it with Util.Helper.ParseDbDateTime. Literal
    /// must be set first, or the call throws NullReferenceException; any parse failure comes from
    /// that helper.
    /// </summary>
    public DateTime ToDateTime() => Util.Helper.ParseDbDateTime(Literal.LiteralValue());

    /// <summary>
    /// DATE 'yyyy-mm-dd' as the Omni DateLiteral around the same string literal.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression()
        => new Parser.Omni.Ast.DateLiteral(TextRange) { Literal = (Parser.Omni.Ast.StringLiteral)Literal.AsOmniExpression() };

    public override string NodeName => StringResolver.GetString(-322533449);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Literal != null)
        {
            visitor.Visit(Literal);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Not a tree node. It has no parent links and no visitor support, and only hands parse output and
/// related state between callers.
/// </summary>
internal sealed class ParseResultHolder
{
    /// <summary>
    /// Null until Statements is assigned; no default is given here.
    /// </summary>
    private Parser.TSQL.Base.Ast.Statement[] statements;
    private InsertStatement                  context;
    private string                           text;
    /// <summary>
    /// Starts as an empty array, so readers can enumerate fallback statements without a null check
    /// unless a caller assigns null.
    /// </summary>
    private Parser.TSQL.Base.Ast.Statement[] fallbackStatements = Array.Empty<Parser.TSQL.Base.Ast.Statement>();

    public Parser.TSQL.Base.Ast.Statement[] Statements
    {
        get => statements;
        set => statements = value;
    }

    public InsertStatement GetContext() => context;

    public void SetContext(InsertStatement value) => context = value;

    public Parser.TSQL.Base.Ast.Statement[] FallbackStatements
    {
        get => fallbackStatements;
        set => fallbackStatements = value;
    }

    public string GetText() => text;

    public void SetText(string value) => text = value;
}

/// <summary>
/// A subquery expression that can hold CTEs, a query block, set-operation tails and an ORDER BY. It
/// converts to an Omni Subquery either directly or through AsOmniExpression.
/// </summary>
internal sealed class SubqueryExpression(TextRange tr) : Parser.Teradata.Ast.Expression(tr)
{
    private bool                        recursive;
    private OwnedList<ItemListNode>     ctes;
    private OwnedList<SetOperationNode> joinedQueries;
    private QuerySpecification2         queryBlock;
    private OrderByListNode             orderBy;

    /// <summary>
    /// Builds a fresh Omni Subquery on every call. Joined queries and CTEs are converted first, and
    /// then one of two shapes is chosen depending on whether QueryBlock has an IntoClause.
    /// </summary>
    internal Parser.Omni.Ast.Subquery BuildSubquery()
    {
        // Each set-operation tail becomes an Omni joined block in list order. ToArray runs the
        // conversion now rather than deferring it.
        Parser.Omni.Ast.JoinedQueryBlock[] joined = JoinedQueries.Select(q => q.ToOmniQueryBlock()).ToArray();
        // A WITH clause is produced only when at least one CTE exists; with none, With is null.
        // Reading Ctes here also creates the empty list if it was missing.
        Parser.Omni.Ast.WithClause with = Ctes.Count > 0 ? BuildWithClause() : null;
        // A query block whose IntoClause holds another SubqueryExpression turns the result into a
        // parenthesized wrapper around that subquery.
        SubqueryExpression into = QueryBlock?.IntoClause;
        // Wrapper shape: the nested subquery is built recursively and becomes InnerSubquery, while
        // WITH, the joined queries and ORDER BY stay on the outer object. QueryBlock itself is not
        // converted on this path.
        if (into != null)
        {
            return new Parser.Omni.Ast.Subquery(TextRange)
            {
                Type          = Parser.Omni.SubqueryType.ParenthesizedSubquery,
                With          = with,
                InnerSubquery = into.BuildSubquery(),
                JoinedQueries = joined,
                OrderBy       = OrderBy?.ToOrderByClause()
            };
        }
        // Plain shape: QueryBlock is converted directly. If QueryBlock is null, the result's
        // QueryBlock is null as well.
        return new Parser.Omni.Ast.Subquery(TextRange)
        {
            Type          = Parser.Omni.SubqueryType.QueryBlock,
            With          = with,
            QueryBlock    = QueryBlock?.ToQueryBlock(),
            JoinedQueries = joined,
            OrderBy       = OrderBy?.ToOrderByClause()
        };
    }

    /// <summary>
    /// Converts every CTE through ToCte, keeping their list order.
    /// </summary>
    private Parser.Omni.Ast.WithClause BuildWithClause() => new Parser.Omni.Ast.WithClause(TextRange)
    {
        Ctes = Ctes.Select(ToCte).ToArray()
    };

    /// <summary>
    /// Delegates to BuildSubquery, so each call returns a new object graph.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression() => BuildSubquery();

    /// <summary>
    /// One flag for the whole WITH clause. ToCte copies it onto every CTE.
    /// </summary>
    internal bool GetRecursive() => recursive;

    internal void SetRecursive(bool value) => recursive = value;

    [Child]
    internal QuerySpecification2 QueryBlock
    {
        get => queryBlock;
        set
        {
            queryBlock = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OrderByListNode OrderBy
    {
        get => orderBy;
        set
        {
            orderBy = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ItemListNode> Ctes
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => ctes ??= new OwnedList<ItemListNode>(this);
    }

    [Child]
    internal OwnedList<SetOperationNode> JoinedQueries
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => joinedQueries ??= new OwnedList<SetOperationNode>(this);
    }

    public override string NodeName => StringResolver.GetString(-322515638);

    /// <summary>
    /// Visits QueryBlock, then OrderBy, then the CTEs, then the joined queries. This differs from
    /// the conversion, which handles joined queries and CTEs first.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (QueryBlock != null)
        {
            visitor.Visit(QueryBlock);
        }
        if (OrderBy != null)
        {
            visitor.Visit(OrderBy);
        }
        if (Ctes != null)
        {
            foreach (ItemListNode cte in Ctes)
            {
                if (cte != null)
                {
                    visitor.Visit(cte);
                }
            }
        }
        if (JoinedQueries != null)
        {
            foreach (SetOperationNode query in JoinedQueries)
            {
                if (query != null)
                {
                    visitor.Visit(query);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }

    /// <summary>
    /// Maps a CTE item: Head becomes the name, each entry in Items becomes a column identifier, and
    /// Tail is built into a subquery wrapped in an Omni Select that spans Tail's range. For
    /// example, with SetRecursive(true) and two CTEs, both Omni CTEs come out with Recursive set.
    /// </summary>
    private Parser.Omni.Ast.Cte ToCte(ItemListNode item) => new Parser.Omni.Ast.Cte(item.TextRange)
    {
        Name      = item.Head.ToOmniIdentifier(),
        Recursive = GetRecursive(),
        Columns   = item.Items.Select(column => column.ToOmniIdentifier()).ToArray(),
        Statement = new Parser.Omni.Ast.Select(item.Tail.TextRange)
        {
            Subquery = item.Tail.BuildSubquery()
        }
    };
}

/// <summary>
/// A quantified comparison that keeps its comparison kind as plain state and one operand expression
/// as its only child.
/// </summary>
internal sealed class QuantifiedComparisonExpression(TextRange tr) : Parser.Db2.Ast.Expression(tr)
{
    private Parser.Db2.QuantifiedComparisonType comparisonType;
    private Parser.Db2.Ast.Expression           operand;

    internal Parser.Db2.QuantifiedComparisonType GetComparisonType() => comparisonType;

    internal void SetComparisonType(Parser.Db2.QuantifiedComparisonType value) => comparisonType = value;

    [Child]
    internal Parser.Db2.Ast.Expression Operand
    {
        get => operand;
        set
        {
            operand = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322515666);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null)
        {
            visitor.Visit(Operand);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Wraps one expression. The node adds no state beyond that child.
/// </summary>
internal sealed class ParenthesizedNode3(TextRange tr) : AstNode(tr)
{
    private SqlExpression inner;

    [Child]
    internal SqlExpression Inner
    {
        get => inner;
        set
        {
            inner = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322563579);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null)
        {
            visitor.Visit(Inner);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// An external-table creation statement. It also implements the shared table, declaration and
/// statement interfaces, so it can be handled through them.
/// </summary>
internal sealed class CreateExternalTableStatement(TextRange tr) : Parser.TSQL.Base.Ast.Statement(tr),
    Parser.Base.Interfaces.Ast.ICreateTable, Parser.Base.Interfaces.Ast.IObjectDeclaration, Parser.Base.Interfaces.Ast.IStatement
{
    private Parser.TSQL.Base.CreateExternalTableType createType;
    private OwnedList<ColumnDefinitionNode7>         columns;
    private FullyQualifiedNameNode                   tableName;
    private ItemListNode10                           options;
    private SelectStatement                          tableOptions;

    internal Parser.TSQL.Base.CreateExternalTableType GetCreateType() => createType;

    internal void SetCreateType(Parser.TSQL.Base.CreateExternalTableType value) => createType = value;

    [Child]
    internal FullyQualifiedNameNode TableName
    {
        get => tableName;
        set
        {
            tableName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ItemListNode10 Options
    {
        get => options;
        set
        {
            options = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SelectStatement TableOptions
    {
        get => tableOptions;
        set
        {
            tableOptions = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ColumnDefinitionNode7> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => columns ??= new OwnedList<ColumnDefinitionNode7>(this);
    }

    /// <summary>
    /// Returns TableName through the interface, so it is null until TableName is set.
    /// </summary>
    public Parser.Base.Interfaces.Ast.IFullName DeclaredName => TableName;

    /// <summary>
    /// Always reports a table, whatever the create type.
    /// </summary>
    public Meta.MetadataObjectType ObjectType => Meta.MetadataObjectType.Table;

    /// <summary>
    /// Reads through DeclaredName, so TableName must be set first, or this throws
    /// NullReferenceException.
    /// </summary>
    public Parser.Base.Binding.ContextInfo Info => DeclaredName.Info;

    /// <summary>
    /// Returns the first column whose name matches through Util.ExtensionsMethods.EqInsensitive;
    /// with duplicates, the earliest one wins. First throws InvalidOperationException when nothing
    /// matches, and every column scanned needs its Column set.
    /// </summary>
    internal ColumnDefinitionNode7 FindColumn(string name) =>
        Columns.First(column => Util.ExtensionsMethods.EqInsensitive(column.Column.Name, name.AsSpan()));

    public override string NodeName => StringResolver.GetString(-322555348);

    /// <summary>
    /// Visits TableName, Options and TableOptions before the column definitions, then the base
    /// class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null)
        {
            visitor.Visit(TableName);
        }
        if (Options != null)
        {
            visitor.Visit(Options);
        }
        if (TableOptions != null)
        {
            visitor.Visit(TableOptions);
        }
        if (Columns != null)
        {
            foreach (ColumnDefinitionNode7 column in Columns)
            {
                if (column != null)
                {
                    visitor.Visit(column);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Adds nothing of its own. It only forwards the range to the dialect's Expression base for derived
/// expression nodes.
/// </summary>
internal abstract class ExpressionBase2 : Parser.Db2.Ast.Expression
{
    protected ExpressionBase2(TextRange tr) : base(tr)
    {
    }
}

/// <summary>
/// A function creation statement with a name, parameters, an optional return type or return
/// columns, a body, attributes, body options and a specific name.
/// </summary>
internal sealed class CreateFunctionStatement3(TextRange tr) : Parser.Db2.Ast.Statement(tr)
{
    private bool                                   flag;
    private OwnedList<ArgumentDefinition>          parameters;
    private OwnedList<ArgumentDefinition>          returnColumns;
    private OwnedList<RoutineCharacteristicClause> attributes;
    private OwnedList<DataTypeNode>                bodyOptions;
    private QualifiedName2                         name;
    private DataTypeNode                           returnType;
    private Parser.Db2.Ast.Statement               body;
    private QualifiedName2                         specificName;

    /// <summary>
    /// Builds an Omni CreateFunction from Name, Parameters, ReturnType, Body and ReturnColumns
    /// only. Each parameter is converted in order.
    /// </summary>
    internal Parser.Omni.Ast.CreateFunction BuildCreateFunction()
    {
        var function = new Parser.Omni.Ast.CreateFunction(TextRange)
        {
            Name       = Name.ToOmniFullName(),
            Parameters = Parameters.Select(parameter => parameter.ToOmniParameterDeclaration()).ToArray(),
            ReturnType = ReturnType?.ToDefinition()
        };
        // The body becomes a one-element array when it converts to a statement, and an empty array
        // when Body is null or its conversion yields null.
        Parser.Omni.Ast.Statement bodyStatement = Body?.AsOmniStatement();
        function.BodyStatements = bodyStatement != null
            ? new[] { bodyStatement }
            : Array.Empty<Parser.Omni.Ast.Statement>();
        // ReturnColumns takes priority. For example, with two return columns and a ReturnType set,
        // the type is ReturnsTable; with no return columns and a ReturnType set, it is ReturnsType;
        // with neither, it stays Invalid.
        function.Type = ReturnColumns.Count > 0
            ? Parser.Omni.CreateFunctionType.ReturnsTable
            : ReturnType != null
                ? Parser.Omni.CreateFunctionType.ReturnsType
                : Parser.Omni.CreateFunctionType.Invalid;
        return function;
    }

    internal bool GetFlag() => flag;

    internal void SetFlag(bool value) => flag = value;

    [Child]
    internal QualifiedName2 Name
    {
        get => name;
        set
        {
            name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DataTypeNode ReturnType
    {
        get => returnType;
        set
        {
            returnType = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Db2.Ast.Statement Body
    {
        get => body;
        set
        {
            body = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedName2 SpecificName
    {
        get => specificName;
        set
        {
            specificName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ArgumentDefinition> Parameters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => parameters ??= new OwnedList<ArgumentDefinition>(this);
    }

    [Child]
    internal OwnedList<ArgumentDefinition> ReturnColumns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => returnColumns ??= new OwnedList<ArgumentDefinition>(this);
    }

    [Child]
    internal OwnedList<RoutineCharacteristicClause> Attributes
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => attributes ??= new OwnedList<RoutineCharacteristicClause>(this);
    }

    [Child]
    internal OwnedList<DataTypeNode> BodyOptions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => bodyOptions ??= new OwnedList<DataTypeNode>(this);
    }

    public override string NodeName => StringResolver.GetString(-322514518);

    /// <summary>
    /// Single children come first (name, return type, body, specific name), followed by the four
    /// lists in declaration order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }
        if (ReturnType != null)
        {
            visitor.Visit(ReturnType);
        }
        if (Body != null)
        {
            visitor.Visit(Body);
        }
        if (SpecificName != null)
        {
            visitor.Visit(SpecificName);
        }
        if (Parameters != null)
        {
            foreach (ArgumentDefinition parameter in Parameters)
            {
                if (parameter != null)
                {
                    visitor.Visit(parameter);
                }
            }
        }
        if (ReturnColumns != null)
        {
            foreach (ArgumentDefinition column in ReturnColumns)
            {
                if (column != null)
                {
                    visitor.Visit(column);
                }
            }
        }
        if (Attributes != null)
        {
            foreach (RoutineCharacteristicClause attribute in Attributes)
            {
                if (attribute != null)
                {
                    visitor.Visit(attribute);
                }
            }
        }
        if (BodyOptions != null)
        {
            foreach (DataTypeNode option in BodyOptions)
            {
                if (option != null)
                {
                    visitor.Visit(option);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// One column definition: a name, an optional default, an extra name, and a three-state nullability
/// setting.
/// </summary>
internal sealed class ColumnDefinitionNode7(TextRange tr) : AstNode(tr)
{
    /// <summary>
    /// Being nullable, this holds true, false or null, and it stays null until SetNullable is
    /// called.
    /// </summary>
    private bool?             nullable;
    private SimpleName        column;
    private DataTypeReference defaultValue;
    private SimpleName        extra;

    internal bool? GetNullable() => nullable;

    internal void SetNullable(bool? value) => nullable = value;

    [Child]
    internal SimpleName Column
    {
        get => column;
        set
        {
            column = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DataTypeReference DefaultValue
    {
        get => defaultValue;
        set
        {
            defaultValue = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Extra
    {
        get => extra;
        set
        {
            extra = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322558822);

    /// <summary>
    /// Visits the column name, then the default, then the extra name; the nullability setting is
    /// not visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Column != null)
        {
            visitor.Visit(Column);
        }
        if (DefaultValue != null)
        {
            visitor.Visit(DefaultValue);
        }
        if (Extra != null)
        {
            visitor.Visit(Extra);
        }
        base.AcceptChildren(ref visitor);
    }
}
