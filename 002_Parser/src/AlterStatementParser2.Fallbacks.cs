/*
 * Clause parsers of the warehouse parser that its files call and no file held, for the rare
 * server-level DDL (endpoints, contracts, queues, resource pools, DBCC, backup, bulk-load items,
 * statistics and index rebuild options) and the clauses no printer, binder or converter reads
 * finer than their text. Each is read as text the way the Synapse parser reads the same clauses
 * (TSqlClauseParser.Clauses.cs): the node covers the clause's tokens and keeps no finer parts.
 * A list item ends at a comma or closing parenthesis at its own depth; a call ends with its
 * parenthesized argument list. The text readers all dialects share (endpoint, contract message,
 * queue, resource pool, statistics, WAIT_AT_LOW_PRIORITY, PERIOD FOR SYSTEM_TIME, OPENDATASOURCE,
 * an aliased source's WITH part) are in TSqlSemanticLookahead.Shared.cs.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal partial class AlterStatementParser2
{
    /// <summary>
    /// Reads tokens as text up to WITH, a semicolon or the end, skipping parenthesized groups
    /// (BACKUP ... TO DISK = '...', DISK = '...' before its WITH options).
    /// </summary>
    private bool ReadTextBeforeWith<T>(T node, out T result) where T : AstNode
    {
        result = node;
        if (!HasLookAheadToken || GetLookAheadTokenKind() is TokenId.With or TokenId.Semicolon)
            return false;
        while (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.With or TokenId.Semicolon))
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

    // ---- lists of options inside parentheses

    /// <summary>The ( CONTENT = ..., FILE_NAME = ..., PLATFORM = ... ) file of ALTER EXTERNAL LANGUAGE ... SET | ADD.</summary>
    private bool ParseExternalLanguageFile(out ClauseNode node) => ReadParenthesizedText(new ClauseNode(LookAheadToken.TextRange), out node);

    // ---- single list items

    /// <summary>The destinations of BACKUP LOG before its WITH options (TO DISK = '...', ...).</summary>
    private bool ParseBackupOptions(out BackupOptionsNode node) => ReadTextBeforeWith(new BackupOptionsNode(LookAheadToken.TextRange), out node);

    /// <summary>One file argument of a DBCC command.</summary>
    private bool ParseDbccFileOption(out ConstraintNode3 node) => ReadItemText(new ConstraintNode3(LookAheadToken.TextRange), out node);

    /// <summary>One WITH option of a DBCC command.</summary>
    private bool ParseDbccListOption(out EmptyNode6 node) => ReadItemText(new EmptyNode6(LookAheadToken.TextRange), out node);

    /// <summary>DBCC dllname ( FREE ).</summary>
    private bool ParseDllNameFreeOptions(out DbccDllNameFreeOption node) => ReadWordText(new DbccDllNameFreeOption(LookAheadToken.TextRange), out node);

    /// <summary>DBCC SQLPERF ( ... ).</summary>
    private bool ParseSqlPerfOptions(out WrapperNode7 node) => ReadWordText(new WrapperNode7(LookAheadToken.TextRange), out node);

    /// <summary>One option of ALTER INDEX ... REBUILD WITH ( ... ).</summary>
    private bool ParseRebuildIndexItem(out RebuildIndexStatement node) => ReadItemText(new RebuildIndexStatement(LookAheadToken.TextRange), out node);

    /// <summary>One option of INSERT ... WITH statistics-style hints (the loop skips the commas).</summary>
    private bool ParseStatistics(out StatisticsNode node) => ReadItemText(new StatisticsNode(LookAheadToken.TextRange), out node);

    // ---- calls (words, their argument list, and any OVER / WITHIN GROUP)

    /// <summary>PREDICT ( MODEL = ..., DATA = ... ) [WITH ( ... )].</summary>
    private bool ParsePredict(out QuadPartNode node) => ReadCallText(new QuadPartNode(LookAheadToken.TextRange), out node);

    // ---- blocks and statements

    /// <summary>ALTER FULLTEXT CATALOG name ..., read as statement text.</summary>
    private bool ParseAlterFulltextCatalogStatement(out Parser.Db2.Ast.AlterFulltextCatalogStatement node) =>
        ParseStatementText(new Parser.Db2.Ast.AlterFulltextCatalogStatement(LookAheadToken.TextRange), false, out node);

    /// <summary>CLOSE ALL SYMMETRIC KEYS / CLOSE SYMMETRIC KEY name, read as statement text.</summary>
    private bool ParseCloseSymmetricKeys(out CreateGenericStatement node) =>
        ParseStatementText(new CreateGenericStatement(LookAheadToken.TextRange), false, out node);

    /// <summary>
    /// ALTER SEARCH PROPERTY LIST as the statement the dispatch assigns: read by the parser of its
    /// clause (ParseAlterSearchPropertyList(out SearchPropertyAlter)); the statement node has no
    /// slot for that clause yet, so it keeps the clause's range only.
    /// </summary>
    private bool ParseAlterSearchPropertyList(out AlterSearchPropertyListStatement node)
    {
        node = new AlterSearchPropertyListStatement(LookAheadToken.TextRange);
        if (!ParseAlterSearchPropertyList(out SearchPropertyAlter _))
            return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
