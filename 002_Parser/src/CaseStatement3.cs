/*
 * Holds a Db2 CASE statement as an optional selector expression, a list of when clauses and a list
 * of else statements. ToOmniStatement converts it into the dialect-neutral form, choosing a simple
 * or a searched case by whether a selector is present. AcceptChildren visits the selector, then
 * each when clause, then each else statement.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Omni.Ast;
using Expression = Parser.Db2.Ast.Expression;
using Statement = Parser.Db2.Ast.Statement;

internal sealed class CaseStatement3 : Statement
{
    private OwnedList<ConditionalBlockStatement>             __whenthens;
    private OwnedList<Statement>                            __elsestatements;
    private Expression                                       __expression;
    
    public CaseStatement3(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// With a selector, such as CASE x WHEN 1 THEN, the result is a SimpleCaseStatement. Without
    /// one, such as CASE WHEN x = 1 THEN, it is a SearchedCaseStatement. Every when clause must
    /// have a non-null Condition, because both paths read it directly.
    /// </summary>
    internal BaseCaseStatement ToOmniStatement()
    {
        if (this.Selector != null)
        {
            return new SimpleCaseStatement(this.TextRange)
            {
                Selector = this.Selector.AsOmniExpression(),
                WhenThens = this.WhenClauses.Select(a => new SimpleCaseWhenThen(a.TextRange)
                {
                    Selectors = new [] { new SelectorValueOrDanglingPredicate(a.Condition.TextRange) { Expression = a.Condition.AsOmniExpression() } },
                    Statements = a.Statements.Select(a => a.AsOmniStatement()).Where(a => a != null).ToArray()
                }).ToArray(),
                ElseStatements = this.ElseBranch.Select(a => a.AsOmniStatement()).Where(a => a != null).ToArray()
            };
        }
        // In the searched form, each when clause's condition is converted directly into the
        // Condition of the neutral when-then.
        return new SearchedCaseStatement(this.TextRange)
        {
            WhenThens = this.WhenClauses.Select(a => new SearchedCaseWhenThen(a.TextRange)
            {
                Condition = a.Condition.AsOmniExpression(),
                Statements = a.Statements.Select(a => a.AsOmniStatement()).Where(a => a != null).ToArray()
            }).ToArray(),
            ElseStatements = this.ElseBranch.Select(a => a.AsOmniStatement()).Where(a => a != null).ToArray()
        };
    }
    
    [Child]
    internal Expression Selector
    {
        get { return this.__expression; }
        set
        {
            this.__expression = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    internal OwnedList<ConditionalBlockStatement> WhenClauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.__whenthens ?? (this.__whenthens = new OwnedList<ConditionalBlockStatement>(this));
        }
    }

    [Child]
    internal OwnedList<Statement> ElseBranch
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.__elsestatements ?? (this.__elsestatements = new OwnedList<Statement>(this));
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322510953);
    
    /// <summary>
    /// Null entries in either list are skipped; the selector is visited first so it precedes the
    /// clauses it is compared with.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Selector != null)
        {
            visitor.Visit(this.Selector);
        }
        if (this.WhenClauses != null)
        {
            foreach (ConditionalBlockStatement item in this.WhenClauses)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.ElseBranch != null)
        {
            foreach (Statement item in this.ElseBranch)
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
