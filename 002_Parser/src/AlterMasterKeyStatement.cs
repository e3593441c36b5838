/*
 * Statement node for altering a master key: an action value plus up to three optional quoted
 * string literal children. Each child setter stores the new literal and makes this statement its
 * parent. AcceptChildren visits FirstPart, SecondPart and ThirdPart in that order, skipping unset
 * ones, and then the base class children. Action is a plain value and is never visited.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Alters a master key.
/// </summary>
internal sealed class AlterMasterKeyStatement : Statement
{
    /// <summary>
    /// The action to take on the master key.
    /// </summary>
    private AlterMasterKeyType _action;
    private QuotedStringLiteral? _firstPart;
    private QuotedStringLiteral? _secondPart;
    private QuotedStringLiteral? _thirdPart;
    
    public AlterMasterKeyStatement(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// The action to take on the master key.
    /// </summary>
    internal AlterMasterKeyType Action
    {
        get => _action;
        set => _action = value;
    }

    [Child]
    internal QuotedStringLiteral? FirstPart
    {
        get => _firstPart;
        // Assigning null clears the slot; only a non-null value has its parent set, and the
        // previously held literal keeps its parent link.
        set
        {
            _firstPart = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    internal QuotedStringLiteral? SecondPart
    {
        get => _secondPart;
        set
        {
            _secondPart = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    internal QuotedStringLiteral? ThirdPart
    {
        get => _thirdPart;
        set
        {
            _thirdPart = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322553751);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstPart is not null)
        {
            visitor.Visit(FirstPart);
        }

        if (SecondPart is not null)
        {
            visitor.Visit(SecondPart);
        }

        if (ThirdPart is not null)
        {
            visitor.Visit(ThirdPart);
        }

        base.AcceptChildren(ref visitor);
    }
}
