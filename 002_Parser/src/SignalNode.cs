/*
 * DB2 SIGNAL / RESIGNAL statement: the SQLSTATE value or condition name in StateExpression, and the
 * MESSAGE_TEXT value of the SET clause in MessageExpression. ToOmniSignal converts it to an Omni
 * Signal: a string state becomes SqlState, a name becomes Condition, and the message becomes a
 * MESSAGE_TEXT information item.
 */
using Parser.Base;
using Db2Ast = Parser.Db2.Ast;
using OmniAst = Parser.Omni.Ast;

internal sealed class SignalNode : Db2Ast.Statement
{
    private bool _isResignal;
    private Db2Ast.Expression _stateExpression;
    private Db2Ast.Expression _messageExpression;

    public SignalNode(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetIsResignal() => _isResignal;

    internal void SetIsResignal(bool value) => _isResignal = value;

    internal OmniAst.Signal ToOmniSignal()
    {
        var state = StateExpression?.AsOmniExpression();
        return new OmniAst.Signal(TextRange)
        {
            SqlState = state as OmniAst.StringLiteral,
            Condition = state as OmniAst.Identifier,
            InformationItems = MessageExpression is null
                ? null
                : [new OmniAst.SignalInformationItem(MessageExpression.TextRange)
                    {
                        Item = Parser.Omni.SignalConditionInformationItem.MessageText,
                        Expression = MessageExpression.AsOmniExpression()
                    }]
        };
    }

    [Child] internal Db2Ast.Expression StateExpression
    {
        get => _stateExpression;
        set { _stateExpression = value; value?.SetParentNode(this); }
    }

    [Child] internal Db2Ast.Expression MessageExpression
    {
        get => _messageExpression;
        set { _messageExpression = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(SignalNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (StateExpression is not null)
            visitor.Visit(StateExpression);
        if (MessageExpression is not null)
            visitor.Visit(MessageExpression);
        base.AcceptChildren(ref visitor);
    }
}
