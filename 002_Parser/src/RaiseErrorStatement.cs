/*
 * RAISERROR: the message, the severity and state (as expressions in State and Argument, or as
 * variables in Code and Detail), the arguments and the WITH options; the old form
 * RAISERROR number 'text' keeps the number in Severity and sets Flag.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class RaiseErrorStatement : Statement
{
    private SqlExpression _message;
    private SqlExpression _state;
    private SimpleName _code;
    private SqlExpression _argument;
    private SimpleName _detail;
    private NumericLiteral _severity;
    private OwnedList<SqlExpression> _arguments;
    private List<RaisErrorOption> _raiseOptions;
    private bool _flag;

    public RaiseErrorStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression Message
    {
        get => _message;
        set { _message = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression State
    {
        get => _state;
        set { _state = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Code
    {
        get => _code;
        set { _code = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression Argument
    {
        get => _argument;
        set { _argument = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Detail
    {
        get => _detail;
        set { _detail = value; value?.SetParentNode(this); }
    }

    [Child]
    internal NumericLiteral Severity
    {
        get => _severity;
        set { _severity = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<SqlExpression> Arguments => _arguments ??= new OwnedList<SqlExpression>(this);

    /// <summary>The WITH options (LOG, NOWAIT, SETERROR), in written order; they are not nodes.</summary>
    internal List<RaisErrorOption> RaiseOptions => _raiseOptions ??= new List<RaisErrorOption>();

    internal bool GetFlag() => _flag;

    internal void SetFlag(bool value) => _flag = value;

    public override string NodeName => nameof(RaiseErrorStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Message != null) visitor.Visit(Message);
        if (State != null) visitor.Visit(State);
        if (Code != null) visitor.Visit(Code);
        if (Argument != null) visitor.Visit(Argument);
        if (Detail != null) visitor.Visit(Detail);
        if (Severity != null) visitor.Visit(Severity);
        if (_arguments != null)
            foreach (var item in _arguments)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
