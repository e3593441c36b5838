/*
 * Models an IN predicate, tested either against a list of value expressions or against a subquery,
 * with a negation flag. BuildInPredicate turns it into the Omni InPredicate form, which
 * AsOmniExpression returns. AcceptChildren walks operand, subquery and values for visitors.
 */
using System.Linq;
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class InPredicateNode : Expression
{
    private bool isNegated;

    [Child]
    internal Expression Operand
    {
        get => operand;
        set
        {
            operand = value;
            value?.SetParentNode(this);
        }
    }
    
    private Expression operand;

    [Child]
    internal SubqueryExpression Subquery
    {
        get => subquery;
        set
        {
            subquery = value;
            value?.SetParentNode(this);
        }
    }
    
    private SubqueryExpression subquery;

    [Child]
    internal OwnedList<Expression> Values => values ??= new OwnedList<Expression>(this);
    private OwnedList<Expression> values;

    public InPredicateNode(TextRange range)
        : base(range)
    {
    }

    /// <summary>
    /// The presence of Subquery picks the form: when it is null the Values list is mapped item by
    /// item, and otherwise Values is ignored even if it is filled. For x NOT IN (1, 2) with no
    /// subquery, the result has Type Expressions, Not true and a two-element InExpressions array.
    /// </summary>
    internal Parser.Omni.Ast.InPredicate BuildInPredicate()
    {
        if (Subquery == null)
        {
            // Operand must be set before this is called, since both branches convert it without a
            // null check. A null entry in Values would likewise fail inside the Select.
            return new Parser.Omni.Ast.InPredicate(TextRange)
            {
                Type = Parser.Omni.InPredicateType.Expressions,
                Not = GetIsNegated(),
                Expression = Operand.AsOmniExpression(),
                InExpressions = Values.Select((value) => value.AsOmniExpression()).ToArray()
            };
        }

        return new Parser.Omni.Ast.InPredicate(TextRange)
        {
            Type = Parser.Omni.InPredicateType.Query,
            Not = GetIsNegated(),
            Expression = Operand.AsOmniExpression(),
            InQuery = Subquery.BuildSubquery()
        };
    }

    /// <summary>
    /// Each call builds a new Omni node; nothing is cached on this instance.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression()
    {
        return BuildInPredicate();
    }

    internal bool GetIsNegated()
    {
        return isNegated;
    }

    internal void SetIsNegated(bool value)
    {
        isNegated = value;
    }

    public override string NodeName => StringResolver.GetString(-322513322);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null)
            visitor.Visit(Operand);
        if (Subquery != null)
            visitor.Visit(Subquery);
        if (Values != null)
        {
            foreach (var item in Values)
                if (item != null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
