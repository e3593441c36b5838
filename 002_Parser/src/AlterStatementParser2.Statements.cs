/*
 * The statements the warehouse parser's dispatch (ALTER, CREATE, DROP, BEGIN, SET, COPY, EXECUTE,
 * ...) names with node types of its own, read as statement text through the shared
 * ParseStatementText (TSqlSemanticLookahead.Statements.cs): the node covers the statement's text
 * and nothing finer is recorded. Where the shared base holds a method of the same name with
 * another node type, the one here is an overload for the type this dispatch asks for.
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

    private bool ParseExecuteStatement(out ExecuteAsStatement node) => ParseStatementText(new ExecuteAsStatement(LookAheadToken.TextRange), false, out node);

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
}
