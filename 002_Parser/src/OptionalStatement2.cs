/*
 * Statement node carrying an enabled flag and one fully qualified name as its body. Only the body
 * is a child, so AcceptChildren visits it alone, when set, before calling the base.
 */
using Parser.Base;

internal sealed class OptionalStatement2 : Parser.TSQL.Base.Ast.Statement
{
    /// <summary>
    /// False until SetEnabled is called; the flag takes no part in visiting.
    /// </summary>
    private bool myEnabled;
    private FullyQualifiedNameNode myBody;

    public OptionalStatement2(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetEnabled() => myEnabled;

    internal void SetEnabled(bool value) => myEnabled = value;

    [Child] internal FullyQualifiedNameNode Body
    {
        get => myBody;
        set
        {
            myBody = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322536529);

    public override void AcceptChildren<Visitor>(ref Visitor visitor)
    {
        {
            var child = Body;
            if (child is not null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
} // class OptionalStatement2
