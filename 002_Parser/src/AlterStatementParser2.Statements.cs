/*
 * The statements the warehouse parser's dispatch (ALTER, CREATE, DROP, BEGIN, SET, COPY, EXECUTE,
 * ...) names with node types of its own, read as statement text through the shared
 * ParseStatementText (TSqlSemanticLookahead.Statements.cs): the node covers the statement's text
 * and nothing finer is recorded. Where the shared base holds a method of the same name with
 * another node type, the one here is an overload for the type this dispatch asks for.
 * EXEC[UTE] is read for real: EXEC name [[@p =] value [OUTPUT], ...] keeps the procedure name in
 * Options and each argument (ParseSelectItem: value in Left, parameter in Right, OUTPUT as the
 * first flag) in Arguments; EXEC ( string expression ) marks the statement Expression and keeps
 * the expression as its argument, the shapes AstConverter turns into Omni's ProcedureCall.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal partial class AlterStatementParser2
{
    private bool ParseAlterBrokerPriority(out BrokerStatement node) => ParseStatementText(new BrokerStatement(LookAheadToken.TextRange), false, out node);

    private bool ParseAlterDatabaseAuditSpecification(out MultiPartStatement2 node) => ParseStatementText(new MultiPartStatement2(LookAheadToken.TextRange), false, out node);

    private bool ParseAlterDatabaseSet(out WrappedStatement8 node) => ParseStatementText(new WrappedStatement8(LookAheadToken.TextRange), false, out node);

    private bool ParseAlterEventSession(out AlterEventSessionStatement node) => ParseStatementText(new AlterEventSessionStatement(LookAheadToken.TextRange), false, out node);

    private bool ParseAlterPartitionFunction(out AlterPartitionFunctionNode node) => ParseStatementText(new AlterPartitionFunctionNode(LookAheadToken.TextRange), false, out node);

    private bool ParseAlterXmlSchemaCollectionStatement(out AssignmentStatement3 node) => ParseStatementText(new AssignmentStatement3(LookAheadToken.TextRange), false, out node);

    private bool ParseCreateFulltextStoplist(out ConditionalStatement5 node) => ParseStatementText(new ConditionalStatement5(LookAheadToken.TextRange), false, out node);

    private bool ParseCreateGeneric(out CreateGenericStatement node) => ParseStatementText(new CreateGenericStatement(LookAheadToken.TextRange), false, out node);

    private bool ParseCreateIndex(out AlterIndexStatement2 node) => ParseStatementText(new AlterIndexStatement2(LookAheadToken.TextRange), false, out node);

    private bool ParseDropAvailabilityGroup(out NamedFlagStatement node) => ParseStatementText(new NamedFlagStatement(LookAheadToken.TextRange), false, out node);

    private bool ParseDropXmlSchemaCollection(out WrappedStatement node) => ParseStatementText(new WrappedStatement(LookAheadToken.TextRange), false, out node);

    private bool ParseMasterKeyStatement(out MasterKeyStatement node) => ParseStatementText(new MasterKeyStatement(LookAheadToken.TextRange), false, out node);

    private bool ParseSymmetricKeyStatement(out DecryptionClauseStatement node) => ParseStatementText(new DecryptionClauseStatement(LookAheadToken.TextRange), false, out node);

    private bool TryParseCopyIntoStatement(out TableDefinitionStatement node) => ParseStatementText(new TableDefinitionStatement(LookAheadToken.TextRange), false, out node);

    private bool TryParseSetOnOffStatement(out WrappedNode3 node) => ParseStatementText(new WrappedNode3(LookAheadToken.TextRange), false, out node);

    /// <summary>
    /// BEGIN has been consumed by the dispatch; the rest (TRAN[SACTION] [name] [WITH MARK ...]) is
    /// read as the statement's text.
    /// </summary>
    private bool BeginTransactionStatement(out Statement statement)
    {
        bool ok = ParseStatementText(new BoolOptionStatement(Token.TextRange), false, out BoolOptionStatement node);
        statement = node;
        return ok;
    }

    private bool ParseExecuteStatement(out ExecuteAsStatement node)
    {
        node = new ExecuteAsStatement(LookAheadToken.TextRange);
        Advance();
        if (TryConsumeToken(TokenId.OpenParen))
        {
            node.SetExecuteAsWhat(ExecuteAsWhat.Expression);
            var text = new FlaggedPairNode4(LookAheadToken.TextRange);
            if (!ParseOrExpression(out SqlExpression value)) return false;
            text.Left = value;
            node.Arguments.Add(text);
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        else
        {
            if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode procedure)) return false;
            node.Options = procedure;
            if (TermStartTokens[(int)LookAheadToken.Id] != 0 || GetLookAheadTokenKind() is TokenId.LocalVar or TokenId.Default || AheadIsIdentifier())
            {
                do
                {
                    if (!ParseSelectItem(out FlaggedPairNode4 argument)) return false;
                    node.Arguments.Add(argument);
                }
                while (TryConsumeToken(TokenId.Comma));
            }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
}
