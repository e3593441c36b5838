/*
 * Builds a temporary query node around a select list, and optionally a grouping list, so later
 * passes can walk it like parsed SQL. The static Create overloads nest a QuerySpecification inside
 * a QueryExpression2 inside this node. Because no source text exists, every level gets
 * TextRange.Empty. Each child slot makes this node the parent of whatever is assigned to it.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

// Solo usado para construir queries desde el código PARA QUE FORMAT RENAME LO PUEDA PROCESAR, y que genera un query de este tipo.
internal sealed class QueryExpressionNode : SqlExpression
{
    public QueryExpressionNode(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Left null until Items is first read, so nodes that never touch the list carry none.
    /// </summary>
    private OwnedList<JoinClause2> items;
    private QueryExpression2 body;
    private SetClauseNode2 clause;
    private ForClauseNode modifier;

    [Child]
    internal QueryExpression2 Body
    {
        get
        {
            return this.body;
        }
        set
        {
            this.body = value;
            // Assigning null clears the slot; the previous child, if any, is replaced without any
            // call on it.
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SetClauseNode2 Clause
    {
        get
        {
            return this.clause;
        }
        set
        {
            this.clause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ForClauseNode Modifier
    {
        get
        {
            return this.modifier;
        }
        set
        {
            this.modifier = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<JoinClause2> Items
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            // The new list is created with this node as owner, and the same instance is returned
            // on every later read.
            return this.items ?? (this.items = new OwnedList<JoinClause2>(this));
        }
    }

    /// <summary>
    /// Delegates to Body, so it throws NullReferenceException when Body was never set, as on a node
    /// built with the constructor alone.
    /// </summary>
    internal System.Collections.Generic.IEnumerable<FullyQualifiedNameNode> GetBodyNodes()
    {
        return this.Body.GetSelectItems();
    }

    /// <summary>
    /// The expressions become the SelectClause of a fresh QuerySpecification, with nothing in the
    /// other clauses.
    /// </summary>
    internal static QueryExpressionNode Create(NodeListNode exprs)
    {
        return new QueryExpressionNode(TextRange.Empty)
            {
                Body = new QueryExpression2(TextRange.Empty)
                    {
                        Query = new QuerySpecification(TextRange.Empty)
                            {
                                SelectClause = exprs
                            }
                    }
            };
    }

    /// <summary>
    /// Same nesting as the one-argument Create, with the second list stored as the GroupByClause.
    /// </summary>
    internal static QueryExpressionNode Create(NodeListNode exprs, TableSourceList exprColAlias)
    {
        return new QueryExpressionNode(TextRange.Empty)
            {
                Body = new QueryExpression2(TextRange.Empty)
                    {
                        Query = new QuerySpecification(TextRange.Empty)
                            {
                                SelectClause = exprs, GroupByClause = exprColAlias
                            }
                    }
            };
    }

    public override string NodeName => "TempCreateQuery";

    public override
    void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {

        // Children are visited in a fixed order: Body, Clause, Modifier, then the Items entries,
        // and the base class last.
        if (this.Body != null)
        {

            visitor.Visit(this.Body);

        }

        if (this.Clause != null)
        {

            visitor.Visit(this.Clause);

        }

        if (this.Modifier != null)
        {

            visitor.Visit(this.Modifier);

        }

        // Reading Items creates the list if it does not exist yet, so a visit leaves an empty
        // owned list on a node that had none.
        if (this.Items != null)
        {

            foreach (var child in this.Items)
            {

                // Null entries in the list are skipped rather than passed to the visitor.
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
