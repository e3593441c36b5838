/*
 * The statement parsers that the dispatch of every T-SQL parser class (CREATE, ALTER, DROP, BEGIN,
 * GRANT, ...) calls and no class held, written once here so all four dialects share them. Each
 * reads its statement as a run of tokens: the node covers the statement's text from the keyword
 * the dispatcher left as look-ahead up to its end, and nothing finer is recorded. A module
 * definition (view, function, procedure, trigger) runs to the end of its batch (GO or the end of
 * the script), since T-SQL allows nothing after it in the batch; any other statement ends at a
 * semicolon, at GO, at a closing parenthesis it did not open, or at a keyword that starts another
 * statement (unless the word before it binds it, as ON in ON DELETE or WITH in WITH GRANT OPTION).
 * A parser class that holds its own fuller method of the same name hides the one here.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal abstract partial class TSqlSemanticLookahead
{
    /// <summary>
    /// The function and keyword name sets of TSqlSemanticLookahead.cs are spelled by hidden strings,
    /// which are not decoded here: they start empty, so those names are told by token kind alone.
    /// </summary>
    static TSqlSemanticLookahead()
    {
        var empty = System.Collections.Frozen.FrozenSet.ToFrozenSet(System.Array.Empty<string>(), System.StringComparer.OrdinalIgnoreCase);
        var lookup = empty.GetAlternateLookup<System.ReadOnlySpan<char>>();
        ScalarFunctionNames = TableFunctionNames = RankingFunctionNames = TableHintNames = lookup;
        StatementKeywordNames = ExpressionFunctionNames = ExpressionStartNames = lookup;
        ValueFunctionNames = empty;
    }

    /// <summary>
    /// The statement keywords that end a statement read as text; the words an ALTER or CREATE body
    /// itself uses (SET, ADD, DROP, ALTER, WITH, ENABLE, DISABLE, MOVE, OPEN, CLOSE, GET, SEND, BEGIN)
    /// are not among them.
    /// </summary>
    private static readonly byte[] StatementTextEndTokens = TokenSet(
        TokenId.Select, TokenId.Insert, TokenId.Update, TokenId.Delete, TokenId.Merge, TokenId.If,
        TokenId.While, TokenId.Declare, TokenId.Exec, TokenId.Execute, TokenId.Return, TokenId.Print,
        TokenId.Raiserror, TokenId.Throw, TokenId.Create, TokenId.Truncate, TokenId.Grant, TokenId.Deny,
        TokenId.Revoke, TokenId.Use, TokenId.Goto, TokenId.Break, TokenId.Continue, TokenId.Waitfor,
        TokenId.Fetch, TokenId.Deallocate, TokenId.Commit, TokenId.Rollback, TokenId.Save, TokenId.Kill,
        TokenId.Backup, TokenId.Restore, TokenId.Dbcc, TokenId.Checkpoint, TokenId.Bulk, TokenId.Semicolon);

    /// <summary>The words after which a statement keyword belongs to the statement being read.</summary>
    private static readonly byte[] StatementTextBindingTokens = TokenSet(
        TokenId.On, TokenId.For, TokenId.Of, TokenId.After, TokenId.Comma, TokenId.With, TokenId.Equality,
        TokenId.Instead, TokenId.To, TokenId.Not);

    /// <summary>
    /// Reads the statement at the look-ahead as text into node (see the file header); false, with
    /// nothing consumed, when the look-ahead is the end of the script, a semicolon or GO.
    /// </summary>
    protected bool ParseStatementText<T>(T node, bool toBatchEnd, out T result) where T : AstNode
    {
        result = node;
        if (!HasLookAheadToken || GetLookAheadTokenKind() is TokenId.Semicolon or TokenId.Go)
            return false;

        Advance();
        var depth = 0;
        while (HasLookAheadToken)
        {
            var kind = GetLookAheadTokenKind();
            if (kind == TokenId.OpenParen)
                depth++;
            else if (kind == TokenId.CloseParen)
            {
                if (depth == 0) break;
                depth--;
            }
            else if (depth == 0 && kind == TokenId.Go)
                break;
            else if (depth == 0 && !toBatchEnd && StatementTextEndTokens[(int) kind] != 0
                     && StatementTextBindingTokens[Token.Id] == 0)
                break;
            Advance();
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    protected bool ParseAddStatement(out BlockStatement3 node) => ParseStatementText(new BlockStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterAssembly(out MergeStatement2 node) => ParseStatementText(new MergeStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterAsymmetricKey(out AlterAsymmetricKeyStatement node) => ParseStatementText(new AlterAsymmetricKeyStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterAuthorization(out TripleOperandStatement node) => ParseStatementText(new TripleOperandStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterAvailabilityGroup(out AlterAvailabilityGroupStatement node) => ParseStatementText(new AlterAvailabilityGroupStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterBroker(out BrokerStatement node) => ParseStatementText(new BrokerStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterCertificate(out AlterCertificateStatement node) => ParseStatementText(new AlterCertificateStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterColumnEncryptionKey(out AlterColumnEncryptionKeyStatement node) => ParseStatementText(new AlterColumnEncryptionKeyStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterCredential(out IfStatement3 node) => ParseStatementText(new IfStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterDatabaseAuditSpec(out Parser.TSQL.Base.MultiPartStatement2 node) => ParseStatementText(new Parser.TSQL.Base.MultiPartStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterDatabaseEncryptionKey(out PairStatement2 node) => ParseStatementText(new PairStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterEvent(out CreateGenericStatement node) => ParseStatementText(new CreateGenericStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterExternalLibrary(out CaseNode node) => ParseStatementText(new CaseNode(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterFulltextCatalog(out Parser.Db2.Ast.AlterFulltextCatalogStatement node) => ParseStatementText(new Parser.Db2.Ast.AlterFulltextCatalogStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterFulltextIndex(out BlockStatement2 node) => ParseStatementText(new BlockStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterFunction(out CreateFunctionStatement2 node) => ParseStatementText(new CreateFunctionStatement2(LookAheadToken.TextRange), true, out node);

    protected bool ParseAlterMasterKey(out AlterMasterKeyStatement node) => ParseStatementText(new AlterMasterKeyStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterMessageType(out AlterMessageTypeValidationStatement node) => ParseStatementText(new AlterMessageTypeValidationStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterPartitionScheme(out SetStatement3 node) => ParseStatementText(new SetStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterRemoteServiceBinding(out TransactionStatement node) => ParseStatementText(new TransactionStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterSearchProperty(out AlterSearchPropertyListStatement node) => ParseStatementText(new AlterSearchPropertyListStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterSecurityPolicy(out UpdateStatement node) => ParseStatementText(new UpdateStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterServerAuditSpecification(out ListedStatementNode node) => ParseStatementText(new ListedStatementNode(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterServerConfiguration(out AlterServerConfigurationStatement node) => ParseStatementText(new AlterServerConfigurationStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterSymmetricKey(out AssignmentNode7 node) => ParseStatementText(new AssignmentNode7(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterTable(out AlterTableStatement3 node) => ParseStatementText(new AlterTableStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseAlterTrigger(out TriggerStatement2 node) => ParseStatementText(new TriggerStatement2(LookAheadToken.TextRange), true, out node);

    protected bool ParseAlterXmlSchemaCollection(out AssignmentStatement3 node) => ParseStatementText(new AssignmentStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseBackupStatement(out CompoundStatement5 node) => ParseStatementText(new CompoundStatement5(LookAheadToken.TextRange), false, out node);

    protected bool ParseBeginConversation(out ConditionalStatement8 node) => ParseStatementText(new ConditionalStatement8(LookAheadToken.TextRange), false, out node);

    protected bool ParseBeginDialog(out ConditionalRoutineStatement node) => ParseStatementText(new ConditionalRoutineStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateAggregate(out CaseStatement2 node) => ParseStatementText(new CaseStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateApplicationRole(out CreateApplicationRoleStatement node) => ParseStatementText(new CreateApplicationRoleStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateAssembly(out CreateAssemblyStatement node) => ParseStatementText(new CreateAssemblyStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateAsymmetricKey(out MergeStatement node) => ParseStatementText(new MergeStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateAvailabilityGroup(out CompoundStatement4 node) => ParseStatementText(new CompoundStatement4(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateBrokerPriority(out ClauseStatement2 node) => ParseStatementText(new ClauseStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateCertificate(out CreateIndexStatement3 node) => ParseStatementText(new CreateIndexStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateColumnEncryptionKey(out WhenStatement node) => ParseStatementText(new WhenStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateColumnMasterKey(out NameListStatement node) => ParseStatementText(new NameListStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateCredential(out BinaryStatement node) => ParseStatementText(new BinaryStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateCryptographicProvider(out PairStatement3 node) => ParseStatementText(new PairStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateDatabaseScopedCredential(out TripleBodyStatement node) => ParseStatementText(new TripleBodyStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateEventNotification(out MultiBlockStatement node) => ParseStatementText(new MultiBlockStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateEventSession(out MultiPartStatement node) => ParseStatementText(new MultiPartStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateExternalDataSource(out AlterStatement node) => ParseStatementText(new AlterStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateExternalFileFormat(out GroupedItemsStatement node) => ParseStatementText(new GroupedItemsStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateExternalLibrary(out MergeStatementNode node) => ParseStatementText(new MergeStatementNode(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateFulltextCatalog(out RowSourceStatement node) => ParseStatementText(new RowSourceStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateFulltextIndex(out ExecuteStatement2 node) => ParseStatementText(new ExecuteStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateFunction(out CreateFunctionStatement node) => ParseStatementText(new CreateFunctionStatement(LookAheadToken.TextRange), true, out node);

    protected bool ParseCreateGenericStatement(out CreateGenericStatement node) => ParseStatementText(new CreateGenericStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateMasterKey(out ExpressionStatement2 node) => ParseStatementText(new ExpressionStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateMessageType(out ThreeOperandStatement node) => ParseStatementText(new ThreeOperandStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreatePartitionFunction(out CompoundStatement3 node) => ParseStatementText(new CompoundStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreatePartitionScheme(out NameListNode node) => ParseStatementText(new NameListNode(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateQueue(out CreateTableStatement8 node) => ParseStatementText(new CreateTableStatement8(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateRemoteServiceBinding(out DeclarationStatement node) => ParseStatementText(new DeclarationStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateRoute(out MergeStatement3 node) => ParseStatementText(new MergeStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateSearchPropertyList(out AssignmentStatement2 node) => ParseStatementText(new AssignmentStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateSecurityPolicy(out CompoundStatement node) => ParseStatementText(new CompoundStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateSelectiveXmlIndex(out CreateSelectiveXmlIndexStatement node) => ParseStatementText(new CreateSelectiveXmlIndexStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateServerAuditSpecification(out MergeStatement6 node) => ParseStatementText(new MergeStatement6(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateService(out TsqlListStatement node) => ParseStatementText(new TsqlListStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateTrigger(out CreateTriggerStatement node) => ParseStatementText(new CreateTriggerStatement(LookAheadToken.TextRange), true, out node);

    protected bool ParseCreateWorkloadGroup(out MultiPartStatement3 node) => ParseStatementText(new MultiPartStatement3(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateXmlIndex(out LoopStatement node) => ParseStatementText(new LoopStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseCreateXmlSchemaCollection(out ControlStatement node) => ParseStatementText(new ControlStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseDropSignature(out ClauseNode3 node) => ParseStatementText(new ClauseNode3(LookAheadToken.TextRange), false, out node);

    protected bool ParseEndConversation(out DeleteStatementNode node) => ParseStatementText(new DeleteStatementNode(LookAheadToken.TextRange), false, out node);

    protected bool ParseFileSpec(out SizeSpecification node) => ReadParenthesizedText(new SizeSpecification(LookAheadToken.TextRange), out node);

    protected bool ParseGetConversationGroupStatement(out TwoPartStatement2 node) => ParseStatementText(new TwoPartStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseGetStatement(out TwoPartStatement2 node) => ParseStatementText(new TwoPartStatement2(LookAheadToken.TextRange), false, out node);

    protected bool ParseIdentityOption(out SingleChildStatement5 node) => ParseStatementText(new SingleChildStatement5(LookAheadToken.TextRange), false, out node);

    protected bool ParseKillQueryNotification(out RestoreOptionStatement node) => ParseStatementText(new RestoreOptionStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseOpenSymmetricKey(out DecryptionClauseStatement node) => ParseStatementText(new DecryptionClauseStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParsePredictFunction(out QuadPartNode node) => ParseStatementText(new QuadPartNode(LookAheadToken.TextRange), false, out node);

    protected bool ParseRestoreStatement(out RestoreStatement node) => ParseStatementText(new RestoreStatement(LookAheadToken.TextRange), false, out node);

    protected bool ParseSendStatement(out ConditionalListStatement node) => ParseStatementText(new ConditionalListStatement(LookAheadToken.TextRange), false, out node);

    /// <summary>
    /// Consumes the words of text (separated by spaces) as the next tokens, comparing each token's
    /// text case-insensitively; false at the first that differs, with the words before it consumed.
    /// </summary>
    protected bool ConsumeKeywords(string text)
    {
        foreach (var word in text.Split(' ', System.StringSplitOptions.RemoveEmptyEntries))
        {
            if (!LookAheadIs(word)) return false;
            Advance();
        }
        return true;
    }

    // Text readers shared by the dialects' clause parsers for the rare items read as text: the node
    // covers the item's tokens and keeps no finer parts.

    /// <summary>Consumes a balanced parenthesized group; false when the look-ahead is not '(' or it is not closed.</summary>
    private protected bool SkipParenthesizedGroup()
    {
        if (GetLookAheadTokenKind() != TokenId.OpenParen)
            return false;
        var depth = 0;
        do
        {
            var kind = GetLookAheadTokenKind();
            if (kind == TokenId.OpenParen) depth++;
            else if (kind == TokenId.CloseParen) depth--;
            Advance();
        } while (depth > 0 && HasLookAheadToken);
        return depth == 0;
    }

    /// <summary>Reads a parenthesized group as the node's text.</summary>
    private protected bool ReadParenthesizedText<T>(T node, out T result) where T : AstNode
    {
        result = node;
        if (!SkipParenthesizedGroup())
            return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a call as text: its words up to the argument list, the list, and each OVER (...) or
    /// WITHIN GROUP (...) that follows.
    /// </summary>
    private protected bool ReadCallText<T>(T node, out T result) where T : AstNode
    {
        result = node;
        while (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.OpenParen or TokenId.Comma
                   or TokenId.CloseParen or TokenId.Semicolon))
            Advance();
        if (!SkipParenthesizedGroup())
            return false;
        while (GetLookAheadTokenKind() is TokenId.Over or TokenId.Within)
        {
            while (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.OpenParen or TokenId.Comma
                       or TokenId.CloseParen or TokenId.Semicolon))
                Advance();
            if (!SkipParenthesizedGroup())
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a list item as text: at least one token, then all up to a comma, closing parenthesis,
    /// semicolon, GO or statement keyword (as in ParseStatementText) at the item's own depth, or the end.
    /// </summary>
    private protected bool ReadItemText<T>(T node, out T result) where T : AstNode
    {
        result = node;
        if (!HasLookAheadToken || GetLookAheadTokenKind() is TokenId.Comma or TokenId.CloseParen or TokenId.Semicolon or TokenId.Go)
            return false;
        for (var first = true; HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.Comma or TokenId.CloseParen or TokenId.Semicolon or TokenId.Go)
             && (first || StatementTextEndTokens[(int) GetLookAheadTokenKind()] == 0 || StatementTextBindingTokens[Token.Id] != 0); first = false)
        {
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                if (!SkipParenthesizedGroup()) return false;
            }
            else
                Advance();
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Reads the keyword at the look-ahead and the parenthesized group that may follow it.</summary>
    private protected bool ReadWordText<T>(T node, out T result) where T : AstNode
    {
        result = node;
        if (!HasLookAheadToken) return false;
        Advance();
        if (GetLookAheadTokenKind() == TokenId.OpenParen && !SkipParenthesizedGroup())
            return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Reads BEGIN ... END (the look-ahead word and the blocks nested in it) as text.</summary>
    private protected bool ReadBlockText<T>(T node, out T result) where T : AstNode
    {
        result = node;
        var depth = 0;
        while (HasLookAheadToken)
        {
            var kind = GetLookAheadTokenKind();
            if (kind is TokenId.Begin or TokenId.Case) depth++;
            else if (kind == TokenId.End) depth--;
            Advance();
            if (depth <= 0) break;
        }
        node.EndOffset = Token.EndOffset;
        return depth == 0;
    }
}
