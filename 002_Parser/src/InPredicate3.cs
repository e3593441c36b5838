/*
 * Expression node for an IN or NOT IN test, holding a pattern kind, an optional full-select child
 * and an owned list of value expressions. The pattern kind is a plain field with no link to which
 * children are filled. The select and the list may both be present at once, and both are visited.
 * Traversal goes to the select first, then each non-null value, then the base expression's
 * children.
 */
using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

/// <summary>
/// :expression [[NOT] IN (:value_list)]
/// </summary>
internal sealed class InPredicate3 : ExpressionBase2
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public InPredicate3(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Methods

    internal Parser.Db2.InPatternType GetPatternType()
    {
        return _inPatternType;
    }

    /// <summary>
    /// Stored as given; nothing here checks it against whether Pattern or Values is populated.
    /// </summary>
    internal void SetPatternType(Parser.Db2.InPatternType value)
    {
        _inPatternType = value;
    }

    #endregion
    #region Properties

    [Parser.Base.Child]
    internal FullSelectNode Pattern
    {
        get
        {
            return _expression;
        }
        set
        {
            this._expression = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Created lazily with this node as owner, so callers can add to it without a null check;
    /// reading it allocates a list even when there are no values.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<Parser.Db2.Ast.Expression> Values
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return _expressions ??= new Parser.Base.OwnedList<Parser.Db2.Ast.Expression>(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322511739);
        }
    }

    #endregion

    #region Methods

    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Pattern != null)
        {
            visitor.Visit(Pattern);
        }
        if (Values != null)
        {
            foreach (var child in Values)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    /// <summary>
    /// inPatternType
    /// </summary>
    private Parser.Db2.InPatternType _inPatternType;

    private Parser.Base.OwnedList<Parser.Db2.Ast.Expression> _expressions;

    private FullSelectNode _expression;

    #endregion
}
