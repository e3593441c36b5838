/*
 * Holds one queue activation setting as a tree node: two enum values chosen by the parser and up
 * to four operand children of different node types. Each operand setter makes this node the
 * child's parent. AcceptChildren hands the non-null operands to the visitor in fixed order, first
 * through fourth, and then lets the base class walk whatever it holds itself.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class QueueSettingActivationNode : AstNode
{
    /// <summary>
    /// Both enum values are plain fields, not children, so a visitor walk never reaches them;
    /// callers read and write them only through the Get and Set methods below.
    /// </summary>
    private QueueSettingActivationItemType _activationItemType;
    private QueueSettingActivationItemExecuteAsType _executeAsType;
    private SqlExpression? _firstOperand;
    private OnOffOptionNode? _secondOperand;
    private FullyQualifiedNameNode? _thirdOperand;
    private QuotedStringLiteral? _fourthOperand;

    public QueueSettingActivationNode(TextRange range) : base(range)
    {
    }

    internal QueueSettingActivationItemType GetActivationItemType()
    {
        return _activationItemType;
    }

    internal void SetActivationItemType(QueueSettingActivationItemType value)
    {
        _activationItemType = value;
    }

    internal QueueSettingActivationItemExecuteAsType GetExecuteAsType()
    {
        return _executeAsType;
    }

    internal void SetExecuteAsType(QueueSettingActivationItemExecuteAsType value)
    {
        _executeAsType = value;
    }

    [Child]
    internal SqlExpression? FirstOperand
    {
        get => _firstOperand;
        // Assigning a node makes this node its parent, while assigning null just empties the slot;
        // the other three operand setters follow the same rule.
        set { _firstOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OnOffOptionNode? SecondOperand
    {
        get => _secondOperand;
        set { _secondOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FullyQualifiedNameNode? ThirdOperand
    {
        get => _thirdOperand;
        set { _thirdOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral? FourthOperand
    {
        get => _fourthOperand;
        set { _fourthOperand = value; value?.SetParentNode(this); }
    }


    public override string NodeName => "Semantic Queue Activation Setting Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstOperand != null)
        {
            visitor.Visit(FirstOperand);
        }

        if (SecondOperand != null)
        {
            visitor.Visit(SecondOperand);
        }

        if (ThirdOperand != null)
        {
            visitor.Visit(ThirdOperand);
        }

        if (FourthOperand != null)
        {
            visitor.Visit(FourthOperand);
        }

        base.AcceptChildren(ref visitor);
    }
}
