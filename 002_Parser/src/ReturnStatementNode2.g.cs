using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
using OldBase = Parser.Db2.Ast;

internal sealed class ReturnStatementNode2 : OldBase.Statement
{
    private Parser.Db2.Ast.Expression _ReturnValue;
    private Parser.Db2.Ast.Statement _Body;

    public ReturnStatementNode2(TextRange textRange) : base(textRange) { }

    internal Parser.Omni.Ast.Return ToOmniReturn()
    {
        var ret = new Parser.Omni.Ast.Return(TextRange);
        ret.Value = Body is SubquerySelectStatement2 md ? md.Query.BuildSubquery() : ReturnValue?.AsOmniExpression();
        return ret;
    }

    [Child] internal Parser.Db2.Ast.Expression ReturnValue { get => _ReturnValue; set { _ReturnValue = value; value?.SetParentNode(this); } }
    [Child] internal Parser.Db2.Ast.Statement Body { get => _Body; set { _Body = value; value?.SetParentNode(this); } }

    public override string NodeName => "SetGlobalVariableStatement";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ReturnValue != null) visitor.Visit(ReturnValue);
        if (Body != null) visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
