/*
 * Token sets (byte tables indexed by token id, nonzero = member) that only the warehouse parser
 * names, written from the switches that follow each test; the shared ones live in
 * TSqlSemanticLookahead.TokenSets.cs.
 */
using Parser.TSQL.Base;

internal partial class AlterStatementParser2
{
    /// <summary>The operators of the additive level of ParseAdditiveExpression: +, - and &amp;.</summary>
    private static readonly byte[] AdditiveOperatorTokens = TokenSet(TokenId.Addition, TokenId.Subtraction, TokenId.BitwiseAnd);

    /// <summary>The operators of the multiplicative level: *, / and %.</summary>
    private static readonly byte[] MultiplicativeOperatorTokens = TokenSet(TokenId.Multiplication, TokenId.Division, TokenId.PercentageSign);

    /// <summary>The prefix operators of a unary expression: +, - and ~.</summary>
    private static readonly byte[] UnaryOperatorTokens = TokenSet(TokenId.Addition, TokenId.Subtraction, TokenId.BitwiseNot);

    /// <summary>
    /// What starts a clustering table option (CLUSTERED [COLUMNSTORE] INDEX ..., HEAP, CLUSTER BY),
    /// tested before DISTRIBUTION, PARTITION and LOCATION in ParseWarehouseTableOption.
    /// </summary>
    private static readonly byte[] ClusteringOptionStartTokens = TokenSet(TokenId.Clustered, TokenId.Heap, TokenId.Cluster);

    /// <summary>What starts a GROUP BY item besides identifiers and calls: a term, or ALL.</summary>
    private static readonly byte[] GroupByStartTokens = Union(TermStartTokens, TokenSet(TokenId.All));

    /// <summary>The rowset functions ParseRowsetFunctionLimited reads: OPENROWSET, OPENQUERY, OPENDATASOURCE.</summary>
    private static readonly byte[] RowsetFunctionTokens = TokenSet(TokenId.Openrowset, TokenId.Openquery, TokenId.Opendatasource);

    /// <summary>What may follow an ORDER BY item: ASC, DESC or USING.</summary>
    private static readonly byte[] SortOptionTokens = TokenSet(TokenId.Asc, TokenId.Desc, TokenId.Using);

    /// <summary>What starts an optionally signed number (TryParseSignedPrimary): a sign or an integer.</summary>
    private static readonly byte[] SignedPrimaryStartTokens = Union(UnaryOperatorTokens, TokenSet(TokenId.IntegerLiteral));

    /// <summary>ON or OFF after "option =".</summary>
    private static readonly byte[] OnOffTokens = TokenSet(TokenId.On, TokenId.Off);

    /// <summary>The functions ParseDateTimeFunction reads: GETDATE, CURRENT_TIMEZONE, GETUTCDATE and the SYSDATETIME family.</summary>
    private static readonly byte[] DateTimeFunctionTokens = TokenSet(TokenId.Getdate, TokenId.Current_Timezone, TokenId.Getutcdate, TokenId.Sysdatetime, TokenId.Sysdatetimeoffset, TokenId.Sysutcdatetime);

    /// <summary>The unit after CHANGE_RETENTION = n: DAYS, HOURS or MINUTES.</summary>
    private static readonly byte[] RetentionUnitTokens = TokenSet(TokenId.Days, TokenId.Hours, TokenId.Minutes);

    /// <summary>
    /// What starts the WITH list besides a common table expression's name: XMLNAMESPACES, or a
    /// variable-named item (ParseXmlNamespaces).
    /// </summary>
    private static readonly byte[] XmlNamespaceStartTokens = TokenSet(TokenId.Xmlnamespaces, TokenId.LocalVar, TokenId.TempVar);

    // ---- sets written from the tests that name them (the switch or the parser that follows each test)

    /// <summary>TRAN or TRANSACTION after BEGIN DISTRIBUTED (ParseOptionalVariableValue).</summary>
    private static readonly byte[] AllowedValueTokens = TokenSet(TokenId.Tran, TokenId.Transaction);

    /// <summary>What BEGIN may be followed by to start a transaction: TRAN or TRANSACTION.</summary>
    private static readonly byte[] BeginTransactionTokens = AllowedValueTokens;

    /// <summary>
    /// The word after SAVE (TRAN, TRANSACTION) or after the QUERY/TABLE test of ParseValueExpression:
    /// one table serves both, as both callers test it right after their own keyword.
    /// </summary>
    private static readonly byte[] KeywordTokenFlags = TokenSet(TokenId.Tran, TokenId.Transaction, TokenId.Query, TokenId.Table);

    /// <summary>What may begin the optional name after QUERY/TABLE: an identifier of any quoting, or a variable.</summary>
    private static readonly byte[] IdentifierFollowTokens = TokenSet(
        TokenId.Identifier, TokenId.BracketedIdentifier, TokenId.Quoted_Identifier, TokenId.DollarIdentifier,
        TokenId.LocalVar, TokenId.TempVar);

    /// <summary>The column attributes of an ALTER COLUMN definition (ParseAlterColumnOption), besides CONSTRAINT/DEFAULT.</summary>
    private static readonly byte[] AlterColumnOptionStartTokens = Union(AlterColumnItemStartTokens, TokenSet(TokenId.Collate, TokenId.Identity, TokenId.Null));

    /// <summary>ADD or DROP of a column property (ROWGUIDCOL, PERSISTED, NOT FOR REPLICATION, SPARSE, HIDDEN, MASKED).</summary>
    private static readonly byte[] ColumnAlterationStartTokens = TokenSet(TokenId.Add, TokenId.Drop);

    /// <summary>The actions of ALTER INDEX: the cases of the switch that follows the test.</summary>
    private static readonly byte[] AlterIndexActionStartTokens = TokenSet(
        TokenId.Rebuild, TokenId.Disable, TokenId.Reorganize, TokenId.Set, TokenId.Resume, TokenId.Pause, TokenId.Abort);

    /// <summary>The items of ALTER SERVER AUDIT: the cases of ParseAlterServerAuditItem.</summary>
    private static readonly byte[] AlterServerAuditItemStartTokens = TokenSet(
        TokenId.To, TokenId.With, TokenId.Where, TokenId.Remove, TokenId.Modify, TokenId.Add, TokenId.Drop);

    /// <summary>What CLOSE names a cursor with besides an identifier: GLOBAL, or a cursor variable.</summary>
    private static readonly byte[] CloseCursorStartTokens = TokenSet(TokenId.Global, TokenId.LocalVar);

    /// <summary>The value after CLUSTER_TYPE = of an availability group: WSFC, EXTERNAL, NONE.</summary>
    private static readonly byte[] ClusterTypeTokens = TokenSet(TokenId.Wsfc, TokenId.External, TokenId.None);

    /// <summary>The built-in type keywords: the cases of the data type switch that follows the test.</summary>
    private static readonly byte[] DataTypeTokenFlags = TokenSet(
        TokenId.Bigint, TokenId.Dec, TokenId.Decimal, TokenId.Numeric, TokenId.Int, TokenId.Integer, TokenId.Smallint,
        TokenId.Tinyint, TokenId.Money, TokenId.Smallmoney, TokenId.Bit, TokenId.Float, TokenId.Real, TokenId.Datetime,
        TokenId.Smalldatetime, TokenId.Datetime2, TokenId.Date, TokenId.Time, TokenId.Text, TokenId.Datetimeoffset,
        TokenId.Hierarchyid, TokenId.Geometry, TokenId.Geography, TokenId.Char, TokenId.Character, TokenId.Varchar,
        TokenId.Nchar, TokenId.Nvarchar, TokenId.Ntext, TokenId.Binary, TokenId.Varbinary, TokenId.Image,
        TokenId.Timestamp, TokenId.Sql_Variant, TokenId.Uniqueidentifier, TokenId.Sysname, TokenId.Rowversion);

    /// <summary>The options of ALTER INDEX ... REBUILD WITH ( ... ) (ParseRebuildIndexItem).</summary>
    private static readonly byte[] IndexOptionStartTokens = TokenSet(
        TokenId.Pad_Index, TokenId.Fillfactor, TokenId.Sort_In_Tempdb, TokenId.Ignore_Dup_Key, TokenId.Statistics_Norecompute,
        TokenId.Statistics_Incremental, TokenId.Online, TokenId.Allow_Row_Locks, TokenId.Allow_Page_Locks, TokenId.Maxdop,
        TokenId.Data_Compression, TokenId.Xml_Compression, TokenId.Resumable, TokenId.Max_Duration,
        TokenId.Optimize_For_Sequential_Key);

    /// <summary>What starts CREATE [UNIQUE] [CLUSTERED | NONCLUSTERED] [COLUMNSTORE] INDEX.</summary>
    private static readonly byte[] IndexStartTokens = TokenSet(
        TokenId.Unique, TokenId.Clustered, TokenId.Nonclustered, TokenId.Columnstore, TokenId.Index);

    /// <summary>What starts a data type name besides an identifier: #temp, @var, a leading dot.</summary>
    private static readonly byte[] NameTokenFlags = ObjectNameStartTokens;

    /// <summary>The keyword second argument of ISJSON(expr, VALUE | ARRAY | OBJECT | SCALAR).</summary>
    private static readonly byte[] OptionalArgumentTokens = TokenSet(TokenId.Value, TokenId.Array, TokenId.Object, TokenId.Scalar);

    /// <summary>The modules that CREATE OR ALTER may name.</summary>
    private static readonly byte[] OrAlterCreatableTokens = _createOrReplaceStartSymbols;

    /// <summary>What may follow a login PASSWORD: OLD_PASSWORD = ..., MUST_CHANGE, UNLOCK.</summary>
    private static readonly byte[] PasswordOptionStartTokens = TokenSet(TokenId.Old_Password, TokenId.Must_Change, TokenId.Unlock);

    /// <summary>The query hints of OPTION ( ... ): the first-level cases of ParseQueryHint.</summary>
    private static readonly byte[] QueryHintTokens = TokenSet(
        TokenId.Order, TokenId.Concat, TokenId.Hash, TokenId.Group, TokenId.Union, TokenId.Merge, TokenId.Loop,
        TokenId.Disable_Optimized_Plan_Forcing, TokenId.Expand, TokenId.Fast, TokenId.Force, TokenId.Externalpushdown,
        TokenId.Scaleoutexecution, TokenId.Disable, TokenId.Ignore_Nonclustered_Columnstore_Index, TokenId.Keep,
        TokenId.Keepfixed, TokenId.Max_Grant_Percent, TokenId.Min_Grant_Percent, TokenId.Maxdop, TokenId.Maxrecursion,
        TokenId.No_Performance_Spool, TokenId.Optimize, TokenId.Parameterization, TokenId.Querytraceon,
        TokenId.Recompile, TokenId.Robust, TokenId.Use, TokenId.Table);

    /// <summary>The single actions of ALTER QUEUE: REBUILD, REORGANIZE, MOVE TO.</summary>
    private static readonly byte[] QueueActionStartTokens = TokenSet(TokenId.Rebuild, TokenId.Reorganize, TokenId.Move);

    /// <summary>The rowset functions (ParseRowsetFunctionLimited).</summary>
    private static readonly byte[] RowsetFunctionStartTokenTable = RowsetFunctionTokens;

    /// <summary>What starts an option value read by ParseOrExpression.</summary>
    private static readonly byte[] ScalarStartTokens = Union(ExpressionStartTokens, TokenSet(TokenId.Null));

    /// <summary>The prefix signs TryParseSignedSimple reads: +, - and ~.</summary>
    private static readonly byte[] SignedSimpleStartTokens = UnaryOperatorTokens;

    /// <summary>
    /// The statement starts of the shared set plus the ones only this dialect's dispatch
    /// (ParseStatement) reads: COPY (INTO), RENAME, ADD and "(" of a parenthesized SELECT. Declared
    /// before the sets below that are defined from it.
    /// </summary>
    private static new readonly byte[] StatementStartTokens = Union(
        TSqlSemanticLookahead.StatementStartTokens, TokenSet(TokenId.Copy, TokenId.Rename, TokenId.Add, TokenId.OpenParen));

    /// <summary>What may start a statement of a statement list.</summary>
    private static readonly byte[] StatementListStartSet = StatementStartTokens;

    /// <summary>The options of UPDATE STATISTICS / CREATE STATISTICS WITH, and the comma between them.</summary>
    private static readonly byte[] StatisticsOptionStartSet = StatisticsOptionStartTokens;
    private static readonly byte[] StatisticsOptionTokens = StatisticsOptionStartTokens;

    /// <summary>The options of CREATE SYMMETRIC KEY ... WITH.</summary>
    private static readonly byte[] SymmetricKeyOptionStartSet = SymmetricKeyOptionStartTokens;

    /// <summary>The niladic system functions ParseSystemValueFunction reads.</summary>
    private static readonly byte[] SystemValueFunctionStartTokens = TokenSet(
        TokenId.Current_Timestamp, TokenId.Current_User, TokenId.User, TokenId.System_User, TokenId.Session_User);

    /// <summary>What starts a table-valued function name besides an identifier.</summary>
    private static readonly byte[] TableFunctionStartTokens = UserDefinedFunctionFirstTokens;

    /// <summary>A table hint, or the comma before the next one (the hint loop skips it).</summary>
    private static readonly byte[] TableHintStartTokens = TableHintClauseStartTokens;

    /// <summary>The unit after a stale-capture threshold: DAYS, HOURS, MINUTES, SECONDS.</summary>
    private static readonly byte[] TimeUnitTokens = TokenSet(TokenId.Days, TokenId.Hours, TokenId.Minutes, TokenId.Seconds);

    /// <summary>What may start the triple clause: a signed primary or a variable.</summary>
    private static readonly byte[] TripleClauseStartTokens = TripleArgumentFirstSet;

    /// <summary>The third argument of DBCC SHRINKFILE: NOTRUNCATE or TRUNCATEONLY.</summary>
    private static readonly byte[] TruncateOptionTokens = TokenSet(TokenId.Notruncate, TokenId.Truncateonly);

    /// <summary>What starts a variable reference besides an identifier: GLOBAL, @var, #temp.</summary>
    private static readonly byte[] VariableReferenceStartTokens = TokenSet(TokenId.Global, TokenId.LocalVar, TokenId.TempVar);

    /// <summary>The short window frame: UNBOUNDED PRECEDING, CURRENT ROW, n PRECEDING.</summary>
    private static readonly byte[] WindowFramePrecedingTokens = PrecedingFrameBoundStartTokens;

    /// <summary>The authentication word after WINDOWS: NTLM, KERBEROS, NEGOTIATE.</summary>
    private static readonly byte[] WindowsPrincipalTokens = WindowsAuthOptionSet;

    /// <summary>The reject options of an external table (ParseRejectOption).</summary>
    private static readonly byte[] RejectOptionStartTokens = TokenSet(
        TokenId.Reject_Type, TokenId.Reject_Value, TokenId.Reject_Sample_Value, TokenId.Rejected_Row_Location);
}
