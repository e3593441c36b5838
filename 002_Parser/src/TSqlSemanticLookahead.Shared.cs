/*
 * Helpers and text fallbacks that two or more T-SQL parser classes held with the same bodies and
 * node types, kept once here (a class's own method of the same name and signature hides one).
 * The fallbacks read a rare clause as text (the node covers its tokens, no finer parts): list
 * items, parenthesized option groups, calls, BEGIN ... END blocks, and rare DDL statements to
 * their end. ParseSizeUnit reads the unit word after a size, ParseBooleanLiteral TRUE | FALSE.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal abstract partial class TSqlSemanticLookahead
{
    /// <summary>
    /// Reads a comma-separated list of items as text up to the closing parenthesis at its own
    /// depth, which is left for the caller.
    /// </summary>
    private protected bool ReadListText<T>(T node, out T result) where T : AstNode
    {
        if (!ReadItemText(node, out result))
            return false;
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ReadItemText(node, out result))
                return false;
        }
        return true;
    }

    /// <summary>The size unit word after a number (KB, MB, GB, TB), consumed; null when none follows.</summary>
    private protected SizeUnit? ParseSizeUnit()
    {
        SizeUnit? unit = GetLookAheadTokenKind() switch
        {
            TokenId.Kb => SizeUnit.kB,
            TokenId.Mb => SizeUnit.MB,
            TokenId.Gb => SizeUnit.GB,
            TokenId.Tb => SizeUnit.TB,
            _ => null,
        };
        if (unit is not null) Advance();
        return unit;
    }

    /// <summary>
    /// Accepts only TRUE or FALSE and produces a GenericNode carrying the keyword's source text.
    /// The node first built from the lookahead is replaced by one built from the consumed token, so
    /// the text and range come from the token that was actually read.
    /// </summary>
    private protected bool ParseBooleanLiteral(out GenericNode node)
    {
        string text = LookAheadTokenText;
        node = new GenericNode(text, LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.False: Advance(); { string rule = TokenText; node = new GenericNode(rule, Token.TextRange); } break;
            case TokenId.True: Advance(); { string rule = TokenText; node = new GenericNode(rule, Token.TextRange); } break;
            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    private protected bool ParseAbortAfterWaitStatement(out AbortAfterWaitStatement node) => ReadListText(new AbortAfterWaitStatement(LookAheadToken.TextRange), out node);
    private protected bool ParseAlterColumnItem(out AlterColumnNode2 node) => ReadWordText(new AlterColumnNode2(LookAheadToken.TextRange), out node);
    private protected bool ParseAtomicBlock(out StatementAndBlockNode node) => ReadBlockText(new StatementAndBlockNode(LookAheadToken.TextRange), out node);
    private protected bool ParseBlock(out BlockNode node) => ReadParenthesizedText(new BlockNode(LookAheadToken.TextRange), out node);
    private protected bool ParseComputedColumn(out MultiClauseNode node) => ReadItemText(new MultiClauseNode(LookAheadToken.TextRange), out node);
    private protected bool ParseCumeDistCall(out SingleChildNode4 node) => ReadCallText(new SingleChildNode4(LookAheadToken.TextRange), out node);
    private protected bool ParseDatabaseMirroringOptions(out ItemListNode14 node) => ReadParenthesizedText(new ItemListNode14(LookAheadToken.TextRange), out node);
    private protected bool ParseOpenDataSource(out ComparisonNode node) => ReadCallText(new ComparisonNode(LookAheadToken.TextRange), out node);
    private protected bool ParsePercentRankCall(out ParenthesizedNode2 node) => ReadCallText(new ParenthesizedNode2(LookAheadToken.TextRange), out node);
    private protected bool ParsePeriodForSystemTime(out PairNode10 node) => ReadCallText(new PairNode10(LookAheadToken.TextRange), out node);
    private protected bool ParseProtocolOptions(out QueryExpression3 node) => ReadParenthesizedText(new QueryExpression3(LookAheadToken.TextRange), out node);
    private protected bool ParseQueueAction(out QueueAlterStatement node) => ReadItemText(new QueueAlterStatement(LookAheadToken.TextRange), out node);
    private protected bool ParseQueueSettings(out QueueSettingsNode node) => ReadItemText(new QueueSettingsNode(LookAheadToken.TextRange), out node);
    private protected bool ParseResourcePoolDefinition(out ResourcePoolDefinition node) => ReadItemText(new ResourcePoolDefinition(LookAheadToken.TextRange), out node);
    private protected bool ParseServiceBrokerOptions(out ListNode3 node) => ReadParenthesizedText(new ListNode3(LookAheadToken.TextRange), out node);
    private protected bool ParseStatisticsOption(out StatisticsNode node) => ReadItemText(new StatisticsNode(LookAheadToken.TextRange), out node);
    private protected bool ParseWithinGroupClause(out FlaggedListNode node) => ReadCallText(new FlaggedListNode(LookAheadToken.TextRange), out node);
    private protected bool ParseWaitAtLowPriority(out AbortAfterWaitStatement node) => ReadWordText(new AbortAfterWaitStatement(LookAheadToken.TextRange), out node);
    private protected bool ParseTableConstraint(out AlterTableConstraint node) => ReadItemText(new AlterTableConstraint(LookAheadToken.TextRange), out node);
    private protected bool ParseColumnDefinition(out ClauseListNode2 node) => ReadItemText(new ClauseListNode2(LookAheadToken.TextRange), out node);
    private protected bool ParseXmlNamespaces(out ColumnListNode3 node) => ReadCallText(new ColumnListNode3(LookAheadToken.TextRange), out node);

    // rare DDL statements read as text to their end
    private protected bool ParseAlterBrokerPriority(out BrokerStatement node) => ParseStatementText(new BrokerStatement(LookAheadToken.TextRange), false, out node);
    private protected bool ParseAlterDatabaseAudit(out MultiPartStatement2 node) => ParseStatementText(new MultiPartStatement2(LookAheadToken.TextRange), false, out node);
    private protected bool ParseAlterEventSession(out AlterEventSessionStatement node) => ParseStatementText(new AlterEventSessionStatement(LookAheadToken.TextRange), false, out node);
    private protected bool ParseCreateDatabaseEncryptionKey(out PairStatement4 node) => ParseStatementText(new PairStatement4(LookAheadToken.TextRange), false, out node);
    private protected bool ParseMasterKeyStatement(out MasterKeyStatement node) => ParseStatementText(new MasterKeyStatement(LookAheadToken.TextRange), false, out node);
    private protected bool ParseSymmetricKeyStatement(out DecryptionClauseStatement node) => ParseStatementText(new DecryptionClauseStatement(LookAheadToken.TextRange), false, out node);

    // options, list items and calls read as text
    private protected bool ParseApproxPercentileFunction(out ApproxPercentileNode node) => ReadCallText(new ApproxPercentileNode(LookAheadToken.TextRange), out node);
    private protected bool ParseColumnDefinition(out ColumnDefinitionNode node) => ReadItemText(new ColumnDefinitionNode(LookAheadToken.TextRange), out node);
    private protected bool ParseColumnDefinition(out ExpressionQuadNode node) => ReadItemText(new ExpressionQuadNode(LookAheadToken.TextRange), out node);
    private protected bool ParseContractMessage(out UnaryNode node) => ReadItemText(new UnaryNode(LookAheadToken.TextRange), out node);
    private protected bool ParseDataCompressionOption(out DataCompressionNode node) => ReadItemText(new DataCompressionNode(LookAheadToken.TextRange), out node);
    private protected bool ParseDataDeletionOption(out TemporalRetentionClause node) => ReadItemText(new TemporalRetentionClause(LookAheadToken.TextRange), out node);
    private protected bool ParseDatabaseSetOption(out CreateTableStatement node) => ReadItemText(new CreateTableStatement(LookAheadToken.TextRange), out node);
    private protected bool ParseEndpointProtocol(out QueryExpression3 node) => ReadWordText(new QueryExpression3(LookAheadToken.TextRange), out node);
    private protected bool ParseLedgerOption(out ItemListNode13 node) => ReadItemText(new ItemListNode13(LookAheadToken.TextRange), out node);
    private protected bool ParseRemoteDataArchiveOption(out OnOffOptionsNode node) => ReadItemText(new OnOffOptionsNode(LookAheadToken.TextRange), out node);
    private protected bool ParseRowsetFunction(out RowsetFunctionNode node) => ReadCallText(new RowsetFunctionNode(LookAheadToken.TextRange), out node);
    private protected bool ParseWindowFrameClause(out RowRangeClause node) => ReadItemText(new RowRangeClause(LookAheadToken.TextRange), out node);
    private protected bool ParseWithClause(out WithClauseNode node) => ReadCallText(new WithClauseNode(LookAheadToken.TextRange), out node);
}
