/*
 * Base class for expression nodes; it adds an optional AT TIME ZONE expression and a collation
 * identifier that any expression may carry. Its conversion helpers match on the runtime type and
 * throw for anything unsupported. The placement checks ask FindParentOfType for enclosing nodes,
 * so they depend on the parent links that the child properties set.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

public abstract class Expression : AstNode, Parser.Base.Interfaces.Ast.IExpression
{
    private Expression _atTimeZone;
    private Identifier _collation;

    protected Expression(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Expression? AtTimeZone
    {
        get => _atTimeZone;
        // Unlike most children, this property can be set after construction; each assignment links
        // the value to this expression.
        set
        {
            _atTimeZone = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier? Collation
    {
        get => _collation;
        set
        {
            _collation = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The base version always throws, so a value comes only from a derived type that overrides it.
    /// </summary>
    public virtual object? Evaluate()
    {
        throw new Exception("Expression type not supported");
    }

    public Expression AsOmniExpression()
    {
        throw new Exception("Expression type not supported");
    }

    /// <summary>
    /// A FullName is returned as is. A bare Identifier is wrapped in a new FullName that has this
    /// node's text range and the identifier as its Obj, and any other type throws.
    /// </summary>
    public FullName AsFullName()
    {
        return this switch
        {
            FullName fullName => fullName,
            Identifier identifier => new FullName(TextRange) { Obj = identifier },
            _ => throw new Exception("Expression type not supported")
        };
    }

    /// <summary>
    /// Only an IntegerLiteral is accepted, and its value comes back as a decimal from AsDecimal;
    /// any other expression throws.
    /// </summary>
    public decimal IntegerValue()
    {
        return this switch
        {
            IntegerLiteral real => real.AsDecimal(),
            _ => throw new Exception("Expression type not supported")
        };
    }

    public string NameAsString()
    {
        return this switch
        {
            FullName fullName => fullName.AsString,
            Identifier identifier => identifier.AsString,
            _ => throw new Exception("Expression type not supported")
        };
    }

    /// <summary>
    /// For a FullName this returns only its Obj part, and an Identifier returns itself.
    /// </summary>
    public Identifier AsIdentifier()
    {
        return this switch
        {
            FullName fullName => fullName.Obj,
            Identifier identifier => identifier,
            _ => throw new Exception("Expression type not supported")
        };
    }

    /// <summary>
    /// Returns true as soon as FindParentOfType finds any listed type. QueryBlock, Subquery and
    /// Select count as well as Update, Insert, Delete and Merge, so an expression inside a query
    /// also qualifies.
    /// </summary>
    public bool IsInsideDmlStatement()
    {
        if (FindParentOfType<QueryBlock>() != null) return true;
        if (FindParentOfType<Subquery>() != null) return true;
        if (FindParentOfType<Select>() != null) return true;
        if (FindParentOfType<Update>() != null) return true;
        if (FindParentOfType<Insert>() != null) return true;
        if (FindParentOfType<Delete>() != null) return true;
        if (FindParentOfType<Merge>() != null) return true;
        return false;
    }

    /// <summary>
    /// True when FindParentOfType finds a SelectListItem for this expression.
    /// </summary>
    public bool IsInsideSelectList()
    {
        return FindParentOfType<SelectListItem>() != null;
    }

    /// <summary>
    /// AtTimeZone is visited before Collation, and both are visited before the base node's
    /// children, whatever the subtype.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (AtTimeZone != null) visitor.Visit(AtTimeZone);
        if (Collation != null) visitor.Visit(Collation);
        base.AcceptChildren(ref visitor);
    }
}
