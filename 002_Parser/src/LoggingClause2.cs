/*
 * Records a Teradata logging clause as a childless syntax-tree node that holds whether logging is
 * on and which operation it names. Both values are plain fields with getters and setters. There is
 * no AcceptChildren override, so a visitor walk goes only through the base.
 */
#nullable enable


using Parser.Teradata;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
internal sealed class LoggingClause2 : AstNode
{
    private bool _isLogged;
    private LoggingOperationName _operationName;

    public LoggingClause2(TextRange a) : base(a) { }

    internal bool GetIsLogged() => _isLogged;
    internal void SetIsLogged(bool a) => _isLogged = a;

    internal LoggingOperationName GetOperationName() => _operationName;
    internal void SetOperationName(LoggingOperationName a) => _operationName = a;

    public override string NodeName => "IDENTOPTION_TERADATA";
}
