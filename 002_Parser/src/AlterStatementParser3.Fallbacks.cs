/*
 * Text fallbacks of the Sybase parser: rare DDL statements and options (certificates, audits,
 * endpoints, mirroring, resource pools, temporal/ledger/stretch table options, DBCC options, ...)
 * and a few rare calls, read as the text they span into the node the caller expects (the base
 * class's ParseStatementText / Read*Text readers). Statements read to their end; clause items to
 * the next comma or closing parenthesis; calls through their parenthesized arguments.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3
{
    /// <summary>
    /// Each statement fallback creates its node from the lookahead token's range before the reader
    /// consumes anything, so the node starts at the statement's first token. Every call in this
    /// group passes false as the second argument.
    /// </summary>
    private bool ParseAlterDatabaseEncryption(out PairStatement2 node) => ParseStatementText(new PairStatement2(LookAheadToken.TextRange), false, out node);
    private bool ParseAlterDatabaseKeyword(out WrappedStatement8 node) => ParseStatementText(new WrappedStatement8(LookAheadToken.TextRange), false, out node);
    /// <summary>
    /// This node type comes from the Db2 AST namespace and is written fully qualified. Callers get
    /// that type, not one from the TSQL base AST used by the other members here.
    /// </summary>
    private bool ParseAlterFulltextCatalogClause(out Parser.Db2.Ast.AlterFulltextCatalogStatement node) => ParseStatementText(new Parser.Db2.Ast.AlterFulltextCatalogStatement(LookAheadToken.TextRange), false, out node);
    private bool ParseCreateAssemblyStatement(out CreateAssemblyStatement node) => ParseStatementText(new CreateAssemblyStatement(LookAheadToken.TextRange), false, out node);
    /// <summary>
    /// The caller receives a CreateQueueStatementNode spanning the statement's text. The node type,
    /// not the method name, decides where consumers find the result.
    /// </summary>
    private bool ParseCreateDatabaseAuditSpecification(out CreateQueueStatementNode node) => ParseStatementText(new CreateQueueStatementNode(LookAheadToken.TextRange), false, out node);
    private bool ParseCreateFullTextCatalog(out RowSourceStatement node) => ParseStatementText(new RowSourceStatement(LookAheadToken.TextRange), false, out node);
    private bool ParseCreateFullTextIndex(out ExecuteStatement2 node) => ParseStatementText(new ExecuteStatement2(LookAheadToken.TextRange), false, out node);
    private bool ParseCreateRouteDefinition(out MergeStatement3 node) => ParseStatementText(new MergeStatement3(LookAheadToken.TextRange), false, out node);
    private bool ParseSchemaElementStatement(out SchemaElementStatement node) => ParseStatementText(new SchemaElementStatement(LookAheadToken.TextRange), false, out node);
    /// <summary>
    /// ParseAddDropSignatureStmt hands its text to a ClauseNode3, yet is read as a whole statement.
    /// It therefore runs to the statement's end rather than stopping at a comma.
    /// </summary>
    private bool ParseAddDropSignatureStmt(out ClauseNode3 node) => ParseStatementText(new ClauseNode3(LookAheadToken.TextRange), false, out node);
    private bool ParseSymmetricKeyStatement(out ChildStatement3 node) => ParseStatementText(new ChildStatement3(LookAheadToken.TextRange), false, out node);
    /// <summary>
    /// The item readers start here. They also build the node at the current lookahead, but stop at
    /// the next comma or closing parenthesis. In "A = 1, B = 2", the node covers "A = 1" and leaves
    /// the comma for the caller's list loop.
    /// </summary>
    private bool ParseAuditOption(out AuditOptionClause node) => ReadItemText(new AuditOptionClause(LookAheadToken.TextRange), out node);
    private bool ParseColumnSet(out UnaryWrapperNode node) => ReadItemText(new UnaryWrapperNode(LookAheadToken.TextRange), out node);
    /// <summary>
    /// ParseMirroringOptions uses the parenthesized reader, so its node covers a whole bracketed
    /// group, unlike the item readers on either side of it.
    /// </summary>
    private bool ParseMirroringOptions(out ItemListNode14 node) => ReadParenthesizedText(new ItemListNode14(LookAheadToken.TextRange), out node);
    /// <summary>
    /// ParseDatabaseOption builds a CreateDatabaseStatement but reads it as an item. A
    /// comma-separated option list therefore yields one such node per option, not one per
    /// statement.
    /// </summary>
    private bool ParseDatabaseOption(out CreateDatabaseStatement node) => ReadItemText(new CreateDatabaseStatement(LookAheadToken.TextRange), out node);
    /// <summary>
    /// The call readers take a leading word together with its parenthesized arguments, so the node
    /// ends at the matching closing parenthesis.
    /// </summary>
    private bool ParseDbccDllNameFree(out DbccDllNameFreeOption node) => ReadCallText(new DbccDllNameFreeOption(LookAheadToken.TextRange), out node);
    private bool ParseSqlPerf(out WrapperNode7 node) => ReadItemText(new WrapperNode7(LookAheadToken.TextRange), out node);
    private bool ParseExternalLanguageFileSpec(out ClauseNode node) => ReadParenthesizedText(new ClauseNode(LookAheadToken.TextRange), out node);
    private bool ParseHistogramOption(out EmptyNode6 node) => ReadItemText(new EmptyNode6(LookAheadToken.TextRange), out node);
    private bool ParseMemoryTableOption(out MemoryTableOptionsClause node) => ReadItemText(new MemoryTableOptionsClause(LookAheadToken.TextRange), out node);
    private bool ParseSystemVersioningOption(out ItemListNode7 node) => ReadItemText(new ItemListNode7(LookAheadToken.TextRange), out node);
    /// <summary>
    /// ParseRebuildIndexOption fills a RebuildIndexStatement through the item reader, so it spans
    /// only one option of the list.
    /// </summary>
    private bool ParseRebuildIndexOption(out RebuildIndexStatement node) => ReadItemText(new RebuildIndexStatement(LookAheadToken.TextRange), out node);
    private bool ParseUpdateUsageOption(out ConstraintNode3 node) => ReadItemText(new ConstraintNode3(LookAheadToken.TextRange), out node);
    private bool ParseAbortAfterWait(out AbortAfterWaitStatement node) => ReadCallText(new AbortAfterWaitStatement(LookAheadToken.TextRange), out node);
    private bool ParsePeriodDefinition(out PairNode10 node) => ReadCallText(new PairNode10(LookAheadToken.TextRange), out node);
    private bool ParseSystemTimePeriod(out SystemTimePeriod node) => ReadItemText(new SystemTimePeriod(LookAheadToken.TextRange), out node);
    private bool ParseTableIndex(out TableIndexDefinition node) => ReadItemText(new TableIndexDefinition(LookAheadToken.TextRange), out node);
    /// <summary>
    /// ParseColumnOption and ParseColumnConstraint read the same item extent and differ only in
    /// node type (AlterColumnNode versus AlterColumnNode2).
    /// </summary>
    private bool ParseColumnOption(out AlterColumnNode node) => ReadItemText(new AlterColumnNode(LookAheadToken.TextRange), out node);
    private bool ParseColumnConstraint(out AlterColumnNode2 node) => ReadItemText(new AlterColumnNode2(LookAheadToken.TextRange), out node);
    private bool ParseTableHint(out TableHintClause node) => ReadItemText(new TableHintClause(LookAheadToken.TextRange), out node);
    /// <summary>
    /// ParseGroupingSetsClause, ParseGroupingSets and ParseCubeOrRollupGroup use the same call
    /// reader with different node types. Each therefore spans a leading word plus its parenthesized
    /// group.
    /// </summary>
    private bool ParseGroupingSetsClause(out OptionListNode node) => ReadCallText(new OptionListNode(LookAheadToken.TextRange), out node);
    private bool ParseGroupingSets(out CompositeNode node) => ReadCallText(new CompositeNode(LookAheadToken.TextRange), out node);
    private bool ParseCubeOrRollupGroup(out FlaggedChildListNode node) => ReadCallText(new FlaggedChildListNode(LookAheadToken.TextRange), out node);
    private bool ParseExpressionListClause(out ItemListNode11 node) => ReadParenthesizedText(new ItemListNode11(LookAheadToken.TextRange), out node);
    private bool ParseRowsetFunctionWithAlias(out CompoundNode node) => ReadItemText(new CompoundNode(LookAheadToken.TextRange), out node);
    private bool ParseOpenRowsetClause(out TableOptionsNode5 node) => ReadCallText(new TableOptionsNode5(LookAheadToken.TextRange), out node);
    private bool ParseStringSplitFunction(out AssignmentNode3 node) => ReadCallText(new AssignmentNode3(LookAheadToken.TextRange), out node);
    private bool ParsePercentileFunction(out PercentileFunction node) => ReadCallText(new PercentileFunction(LookAheadToken.TextRange), out node);
    private bool ParseCumeDistFunction(out SingleChildNode4 node) => ReadCallText(new SingleChildNode4(LookAheadToken.TextRange), out node);
    private bool ParsePercentRankFunction(out ParenthesizedNode2 node) => ReadCallText(new ParenthesizedNode2(LookAheadToken.TextRange), out node);
    private bool ParseNtileFunction(out ChildQuadNode node) => ReadCallText(new ChildQuadNode(LookAheadToken.TextRange), out node);
    private bool ParseStringAggFunction(out ChildFiveNode node) => ReadCallText(new ChildFiveNode(LookAheadToken.TextRange), out node);
    /// <summary>
    /// QueryOptionsNode is produced here by the call reader and again by ParseQueryOption through
    /// the item reader. Two nodes of the same type can thus cover different extents.
    /// </summary>
    private bool ParseJsonObjectFunction(out QueryOptionsNode node) => ReadCallText(new QueryOptionsNode(LookAheadToken.TextRange), out node);
    private bool ParseNextValueFor(out ExpressionPairNode node) => ReadCallText(new ExpressionPairNode(LookAheadToken.TextRange), out node);
    private bool ParseGetConversationGroup(out TwoPartStatement2 node) => ReadCallText(new TwoPartStatement2(LookAheadToken.TextRange), out node);
    /// <summary>
    /// The two ParseFileSpec overloads differ only in their out parameter type. C# requires an out
    /// argument's type to match exactly, so the caller's variable type (SizeOptionsNode or
    /// SizeSpecNode2) selects the overload.
    /// </summary>
    private bool ParseFileSpec(out SizeOptionsNode node) => ReadParenthesizedText(new SizeOptionsNode(LookAheadToken.TextRange), out node);
    private bool ParseFileSpec(out SizeSpecNode2 node) => ReadParenthesizedText(new SizeSpecNode2(LookAheadToken.TextRange), out node);
    private bool ParseQueryOption(out QueryOptionsNode node) => ReadItemText(new QueryOptionsNode(LookAheadToken.TextRange), out node);
    /// <summary>
    /// ParseIndexOption fills an IndexDefinition with a single item's text, stopping before the
    /// next comma.
    /// </summary>
    private bool ParseIndexOption(out IndexDefinition node) => ReadItemText(new IndexDefinition(LookAheadToken.TextRange), out node);
    /// <summary>
    /// ParseConstraintDefinition is read as an item, so an AlterTableConstraint node ends at the
    /// next comma or closing parenthesis.
    /// </summary>
    private bool ParseConstraintDefinition(out AlterTableConstraint node) => ReadItemText(new AlterTableConstraint(LookAheadToken.TextRange), out node);
}
