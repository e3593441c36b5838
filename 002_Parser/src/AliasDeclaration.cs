/*
 * Syntax-tree node that pairs a qualified alias name with an identifier value. Each setter stores
 * its node and makes this declaration the parent. AcceptChildren visits the name, then the value,
 * skipping nulls, and finally the base node's children.
 */
using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class AliasDeclaration : Parser.Base.AstNode
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public AliasDeclaration(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Properties

    /// <summary>
    /// Backed by _target, while AliasValue is backed by _operator.
    /// </summary>
    [Parser.Base.Child]
    internal QualifiedNameExpression AliasName
    {
        get
        {
            return _target;
        }
        // Assigning null clears the field without touching the node previously held.
        set
        {
            this._target = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode AliasValue
    {
        get
        {
            return _operator;
        }
        set
        {
            this._operator = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322518873);

    #endregion

    #region Methods

    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The order is fixed, name before value, so a visitor collecting aliases meets the name
        // first.
        if (AliasName != null)
        {
            visitor.Visit(AliasName);
        }
        if (AliasValue != null)
        {
            visitor.Visit(AliasValue);
        }
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    private QualifiedNameExpression _target;

    private IdentifierNode _operator;

    #endregion
}
