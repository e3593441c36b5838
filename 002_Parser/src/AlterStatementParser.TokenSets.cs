/*
 * Token sets that only the SQL Server parser names: tables indexed by token id, a nonzero entry
 * marking a member (callers test Set[(int)LookAheadToken.Id] != 0). Each set is written from
 * what its callers say it admits: the comment at the test, and the cases of the switch that
 * follows it. Identifiers are tested apart by the callers (AheadIsIdentifier), so the sets that
 * start a name hold only the other tokens that may. Where a caller names a set the base class
 * already holds under another name, the name points at it.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser
{
    /// <summary>
    /// The words that start a statement in this class, as its IsStatementStart lists them
    /// (AlterStatementParser.ObjectKindPredicates.cs): the statement keywords, END, GO, TRAN/TRANSACTION, TRY and
    /// ATOMIC after BEGIN, a label, a parenthesized query and an empty statement.
    /// </summary>
    private new static readonly byte[] StatementStartTokens = TokenSet(
        TokenId.LabelName, TokenId.OpenParen, TokenId.Semicolon, TokenId.Add, TokenId.Alter, TokenId.Backup,
        TokenId.Begin, TokenId.Break, TokenId.Bulk, TokenId.Checkpoint, TokenId.Close, TokenId.Commit,
        TokenId.Continue, TokenId.Create, TokenId.Dbcc, TokenId.Deallocate, TokenId.Declare, TokenId.Delete,
        TokenId.Deny, TokenId.Drop, TokenId.End, TokenId.Exec, TokenId.Execute, TokenId.Fetch, TokenId.Goto,
        TokenId.Grant, TokenId.If, TokenId.Insert, TokenId.Kill, TokenId.Merge, TokenId.Open, TokenId.Print,
        TokenId.Raiserror, TokenId.Reconfigure, TokenId.Restore, TokenId.Return, TokenId.Revert, TokenId.Revoke,
        TokenId.Rollback, TokenId.Save, TokenId.Select, TokenId.Set, TokenId.Setuser, TokenId.Shutdown,
        TokenId.Tran, TokenId.Transaction, TokenId.Truncate, TokenId.Update, TokenId.Use, TokenId.Waitfor,
        TokenId.While, TokenId.With, TokenId.Atomic, TokenId.Disable, TokenId.Enable, TokenId.Get, TokenId.Go,
        TokenId.Send, TokenId.Throw, TokenId.Try);

    // ---- names, values and expressions

    /// <summary>Tokens other than identifiers that start a (multi-part) name: #temp, @var, a leading dot.</summary>
    private static readonly byte[] IdentifierStartTokens = ObjectNameStartTokens;
    private static readonly byte[] IdentifierTokens = ObjectNameStartTokens;
    private static readonly byte[] MultiPartIdentifierStartTokens = ObjectNameStartTokens;
    private static readonly byte[] MultiPartNameStartTokens = ObjectNameStartTokens;
    private static readonly byte[] TableNameStartTokens = ObjectNameStartTokens;
    private static readonly byte[] TableNameTokens = ObjectNameStartTokens;
    private static readonly byte[] InsertTargetFirstTokens = ObjectNameStartTokens;
    private static readonly byte[] ColumnNameStartTokens = ObjectNameStartTokens;
    private static readonly byte[] WithItemStartTokens = Union(ObjectNameStartTokens, TokenSet(TokenId.Xmlnamespaces));
    private static readonly byte[] SecurityNameStartTokens = TokenSet(TokenId.LocalVar, TokenId.TempVar);

    /// <summary>A transaction or savepoint name after TRAN: a name or a variable.</summary>
    private static readonly byte[] NameStartBitmap = TokenSet(TokenId.Identifier, TokenId.BracketedIdentifier, TokenId.LocalVar);

    /// <summary>What starts an expression besides identifiers and function calls (callers test those apart).</summary>
    private static readonly byte[] ExpressionFirstTokens = ExpressionStartTokens;
    private static readonly byte[] ExpressionStartTokenSet = ExpressionStartTokens;
    private static readonly byte[] ComparisonFirstTokens = ExpressionStartTokens;
    private static readonly byte[] GroupByFirstTokens = ExpressionStartTokens;
    private static readonly byte[] ValueStartTokens = ExpressionStartTokens;
    private static readonly byte[] scalar_expressionSTARTS = ExpressionStartTokens;
    private static readonly byte[] SelectElementTokens = _selectElementStartSymbols;

    /// <summary>The literal tokens.</summary>
    private static readonly byte[] LiteralTokens = LiteralFirstSet;

    /// <summary>
    /// What starts a signed numeric value (ParseSignedOperand: a sign, then ParseLiteralExpression):
    /// a sign or a numeric literal. Strings and variables have their own branches in the callers.
    /// </summary>
    private static readonly byte[] SignedOperandTokens = TokenSet(
        TokenId.IntegerLiteral, TokenId.RealLiteral, TokenId.MoneyLiteral, TokenId.HexIntegerLiteral,
        TokenId.Addition, TokenId.Subtraction, TokenId.BitwiseNot);
    private static readonly byte[] SignedOperandStartTokenSet = SignedOperandTokens;
    private static readonly byte[] SignedExpressionTokens = SignedOperandTokens;
    private static readonly byte[] SignedValueBitmap = SignedScalarFirstSet;

    /// <summary>The sign operators of a unary arithmetic expression (+, -, ~).</summary>
    private static readonly byte[] unary_arithmetic_expressionSTARTS = TokenSet(TokenId.Addition, TokenId.Subtraction, TokenId.BitwiseNot);

    /// <summary>The operators of the additive level (+, -, and the bitwise AND that shares it).</summary>
    private static readonly byte[] AdditiveOperatorTokenSet = TokenSet(TokenId.Addition, TokenId.Subtraction, TokenId.BitwiseAnd);

    /// <summary>The operators of the multiplicative level (*, /, %).</summary>
    private static readonly byte[] MultiplicativeOperatorTokens = TokenSet(TokenId.Multiplication, TokenId.Division, TokenId.PercentageSign);

    /// <summary>The niladic date and time functions written as keywords.</summary>
    private static readonly byte[] DateTimeFunctionTokenSet = TokenSet(
        TokenId.Getdate, TokenId.Getutcdate, TokenId.Sysdatetime, TokenId.Sysdatetimeoffset, TokenId.Sysutcdatetime,
        TokenId.Current_Timezone);

    /// <summary>The niladic system values written as keywords (CURRENT_USER, SESSION_USER, ...).</summary>
    private static readonly byte[] SystemValueTokens = TokenSet(
        TokenId.Current_Timestamp, TokenId.Current_User, TokenId.Session_User, TokenId.System_User, TokenId.User);

    /// <summary>TOP without parentheses: a number or a variable.</summary>
    private static readonly byte[] TopLiteralTokens = TokenSet(TokenId.IntegerLiteral, TokenId.RealLiteral, TokenId.LocalVar);

    /// <summary>
    /// What makes THROW take its argument list (ParseThrowStatement): a first argument, a signed
    /// number or a variable (THROW 50000, 'message', 1).
    /// </summary>
    private static readonly byte[] KeyValueTokens = Union(SignedOperandTokens, TokenSet(TokenId.LocalVar));

    /// <summary>The words that name a user-defined function beyond identifiers (LEFT and RIGHT as functions).</summary>
    private static readonly byte[] FunctionNameTokens = TokenSet(TokenId.Left, TokenId.Right);

    /// <summary>ISJSON's optional type constraint (VALUE, ARRAY, OBJECT, SCALAR).</summary>
    private static readonly byte[] ArgumentPairOptionTokens = TokenSet(TokenId.Value, TokenId.Array, TokenId.Object, TokenId.Scalar);

    // ---- statements and bodies

    /// <summary>What starts a statement of a batch.</summary>
    /// <summary>
    /// What ParseStatement dispatches on at the top of a script: the statement words, and a
    /// procedure name written without EXEC.
    /// </summary>
    private static readonly byte[] StatementStartTokenSet = Union(StatementStartTokens, TokenSet(TokenId.Identifier));

    /// <summary>What starts a module body written without BEGIN ... END: a statement.</summary>
    private static readonly byte[] ProcedureBodyTokens = StatementStartTokens;
    private new static readonly byte[] ProcedureBodyStartTokens = StatementStartTokens;

    /// <summary>The object kinds CREATE may take OR ALTER before (OR itself marks the OR ALTER form).</summary>
    private static readonly byte[] AlterableObjectTokens = TokenSet(
        TokenId.Or, TokenId.Function, TokenId.Trigger, TokenId.View, TokenId.Procedure, TokenId.Proc);

    /// <summary>TRAN and TRANSACTION.</summary>
    private static readonly byte[] TransactionKeywordBitmap = TokenSet(TokenId.Tran, TokenId.Transaction);

    /// <summary>CREATE ... INDEX: the index kinds tested before the keyword switch.</summary>
    private static readonly byte[] IndexTokens = TokenSet(
        TokenId.Unique, TokenId.Clustered, TokenId.Nonclustered, TokenId.Index, TokenId.Columnstore);

    // ---- tables, columns and types

    /// <summary>The built-in type keywords the data type switch lists.</summary>
    private static readonly byte[] BuiltInDataTypeTokens = TokenSet(
        TokenId.Bigint, TokenId.Int, TokenId.Integer, TokenId.Smallint, TokenId.Tinyint, TokenId.Bit, TokenId.Decimal,
        TokenId.Dec, TokenId.Numeric, TokenId.Money, TokenId.Smallmoney, TokenId.Float, TokenId.Real, TokenId.Datetime,
        TokenId.Smalldatetime, TokenId.Datetime2, TokenId.Datetimeoffset, TokenId.Date, TokenId.Time, TokenId.Char,
        TokenId.Varchar, TokenId.Nchar, TokenId.Nvarchar, TokenId.Text, TokenId.Ntext, TokenId.Binary, TokenId.Varbinary,
        TokenId.Image, TokenId.Uniqueidentifier, TokenId.Xml, TokenId.Cursor, TokenId.Table, TokenId.Timestamp,
        TokenId.Rowversion, TokenId.Sql_Variant);
    private new static readonly byte[] DataTypeStartTokens = BuiltInDataTypeTokens;
    private static readonly byte[] DecimalTokens = DecimalTypeTokens;
    private static readonly byte[] IntegerTokens = IntTypeTokens;

    /// <summary>What starts a column definition besides its name: the built-in type words a name may be spelt as.</summary>
    private static readonly byte[] ColumnDefinitionStartTokens = ObjectNameStartTokens;

    /// <summary>The column options (COLLATE, IDENTITY, NOT NULL, NULL, ROWGUIDCOL, ENCRYPTED, FILESTREAM, MASKED, SPARSE, CONSTRAINT, DEFAULT, ...).</summary>
    private new static readonly byte[] ColumnOptionStartTokens = TokenSet(
        TokenId.Collate, TokenId.Identity, TokenId.Not, TokenId.Null, TokenId.Rowguidcol, TokenId.Encrypted,
        TokenId.Filestream, TokenId.Masked, TokenId.Sparse, TokenId.Constraint, TokenId.Default, TokenId.Primary,
        TokenId.Unique, TokenId.Check, TokenId.Foreign, TokenId.References, TokenId.Generated, TokenId.Hidden,
        TokenId.Index);

    /// <summary>ALTER COLUMN: the modifications written after the type (ENCRYPTED WITH, MASKED WITH).</summary>
    private static readonly byte[] ColumnModificationStartTokens = TokenSet(TokenId.Encrypted, TokenId.Masked);

    /// <summary>ALTER COLUMN: ADD / DROP of a column property.</summary>
    private new static readonly byte[] AlterColumnItemStartTokens = TokenSet(TokenId.Add, TokenId.Drop);

    /// <summary>The words after which an index option list starts in a constraint (WITH, ON).</summary>
    private static readonly byte[] IndexOptionStartTokenSet = TokenSet(TokenId.With, TokenId.On);

    /// <summary>ALTER INDEX: the actions (REBUILD, DISABLE, REORGANIZE, SET, RESUME, PAUSE, ABORT).</summary>
    private static readonly byte[] AlterIndexActionTokens = TokenSet(
        TokenId.Rebuild, TokenId.Disable, TokenId.Reorganize, TokenId.Set, TokenId.Resume, TokenId.Pause, TokenId.Abort);

    /// <summary>The first relational index option of a WITH (...) list.</summary>
    private static readonly byte[] RelationalIndexOptionTokens = TokenSet(
        TokenId.Pad_Index, TokenId.Fillfactor, TokenId.Sort_In_Tempdb, TokenId.Ignore_Dup_Key, TokenId.Statistics_Norecompute,
        TokenId.Statistics_Incremental, TokenId.Drop_Existing, TokenId.Online, TokenId.Allow_Row_Locks,
        TokenId.Allow_Page_Locks, TokenId.Optimize_For_Sequential_Key, TokenId.Maxdop, TokenId.Data_Compression,
        TokenId.Xml_Compression, TokenId.Resumable, TokenId.Max_Duration);

    /// <summary>The memory-optimized table options (MEMORY_OPTIMIZED, DURABILITY).</summary>
    private static readonly byte[] MemoryOptionTokens = TokenSet(TokenId.Memory_Optimized, TokenId.Durability);

    /// <summary>ASC and DESC.</summary>
    private static readonly byte[] SortDirectionTokens = TokenSet(TokenId.Asc, TokenId.Desc);

    /// <summary>CHANGE_RETENTION units (DAYS, HOURS, MINUTES).</summary>
    private static readonly byte[] RetentionUnitTokenSet = TokenSet(TokenId.Days, TokenId.Hours, TokenId.Minutes);

    /// <summary>ON and OFF.</summary>
    private static readonly byte[] OnOffTokenSet = TokenSet(TokenId.On, TokenId.Off);

    // ---- FROM clause

    /// <summary>The words that continue a table source with a join.</summary>
    private static readonly byte[] JoinTokens = TokenSet(
        TokenId.Inner, TokenId.Left, TokenId.Right, TokenId.Full, TokenId.Cross, TokenId.Join, TokenId.Outer);

    /// <summary>LEFT, RIGHT and FULL.</summary>
    private static readonly byte[] OuterJoinTokens = OuterJoinFirstTokens;

    /// <summary>The join hints (LOOP, HASH, MERGE, REMOTE).</summary>
    private static readonly byte[] JoinHintTokens = JoinHintFirstTokens;

    /// <summary>
    /// The rowset functions that may stand as a table source or an insert target, the three ParseRowsetFunction
    /// reads (OPENJSON, STRING_SPLIT, GENERATE_SERIES and PREDICT have their own branches in ParseTableSource).
    /// </summary>
    private static readonly byte[] RowsetFunctionTokens = TokenSet(TokenId.Openrowset, TokenId.Opendatasource, TokenId.Openquery);
    private new static readonly byte[] RowsetFunctionStartTokens = RowsetFunctionTokens;
    private new static readonly byte[] RowsetFunctionFirstTokens = RowsetFunctionTokens;

    /// <summary>The table hints of WITH (...), and the limited ones a DML target takes.</summary>
    private static readonly byte[] TableHintTokens = TokenSet(
        TokenId.Index, TokenId.Forceseek, TokenId.Forcescan, TokenId.Holdlock, TokenId.Nolock, TokenId.Nowait,
        TokenId.Paglock, TokenId.Readcommitted, TokenId.Readpast, TokenId.Readuncommitted, TokenId.Repeatableread,
        TokenId.Rowlock, TokenId.Serializable, TokenId.Snapshot, TokenId.Tablock, TokenId.Tablockx, TokenId.Updlock,
        TokenId.Xlock, TokenId.Noexpand, TokenId.Keepidentity, TokenId.Keepdefaults, TokenId.Ignore_Constraints,
        TokenId.Ignore_Triggers, TokenId.Spatial_Window_Max_Cells, TokenId.Fastfirstrow, TokenId.Readcommittedlock, TokenId.Comma);
    private static readonly byte[] LimitedTableHintTokens = TableHintTokens;

    /// <summary>The query hints of OPTION (...) that the hint switch reads.</summary>
    private static readonly byte[] QueryHintBitmap = TokenSet(
        TokenId.Hash, TokenId.Order, TokenId.Concat, TokenId.Merge, TokenId.Loop, TokenId.Force, TokenId.Keep,
        TokenId.Keepfixed, TokenId.Expand, TokenId.Fast, TokenId.Maxdop, TokenId.Maxrecursion, TokenId.Optimize,
        TokenId.Parameterization, TokenId.Recompile, TokenId.Robust, TokenId.Use, TokenId.Table, TokenId.Ignore_Nonclustered_Columnstore_Index,
        TokenId.Max_Grant_Percent, TokenId.Min_Grant_Percent, TokenId.No_Performance_Spool, TokenId.Querytraceon);

    /// <summary>The frame bounds before PRECEDING / FOLLOWING (UNBOUNDED, CURRENT ROW, a number).</summary>
    private static readonly byte[] WindowFramePrecedingStartTokens = TokenSet(TokenId.Unbounded, TokenId.Current, TokenId.IntegerLiteral);

    /// <summary>FETCH orientations, and what may stand before FROM.</summary>
    private static readonly byte[] FetchOrientationTokens = bcyb;
    private static readonly byte[] FetchPrefixTokens = bcya;

    /// <summary>ROW and ROWS; FIRST and NEXT (OFFSET ... FETCH).</summary>
    private static readonly byte[] RowOrRowsTokens = RowsKeywordTokens;
    private static readonly byte[] FirstOrNextTokens = FirstNextKeywordTokens;

    // ---- cursors

    /// <summary>
    /// The second word its only caller (ParseSaveStatement, the SAVE statement) requires: TRAN or
    /// TRANSACTION, as in SAVE TRAN name.
    /// </summary>
    private static readonly byte[] CursorOptionTokens = TokenSet(TokenId.Tran, TokenId.Transaction);

    /// <summary>CLOSE: what starts a cursor name besides an identifier (GLOBAL, a variable).</summary>
    private static readonly byte[] CloseCursorStartTokenSet = TokenSet(TokenId.Global, TokenId.LocalVar);

    // ---- logins, users and keys

    /// <summary>The user sources that take a name (CERTIFICATE, ASYMMETRIC KEY, LOGIN).</summary>
    private static readonly byte[] UserSourceStartTokens = UserSourceKindSet;

    /// <summary>ALTER LOGIN ... PASSWORD = '...': what may follow the password (OLD_PASSWORD, MUST_CHANGE, UNLOCK).</summary>
    private static readonly byte[] PasswordSuffixTokens = TokenSet(TokenId.Old_Password, TokenId.Must_Change, TokenId.Unlock);

    /// <summary>The word WINDOWS may take after it in a principal option.</summary>
    private static readonly byte[] WindowsOptionTokens = TokenSet(TokenId.Identifier, TokenId.StringLiteral);

    /// <summary>CREATE SYMMETRIC KEY ... WITH: the key options (KEY_SOURCE, ALGORITHM, IDENTITY_VALUE, PROVIDER_KEY_NAME, CREATION_DISPOSITION).</summary>
    private static readonly byte[] SymmetricKeyOptionTokens = TokenSet(
        TokenId.Key_Source, TokenId.Algorithm, TokenId.Identity_Value, TokenId.Provider_Key_Name, TokenId.Creation_Disposition);

    // ---- databases, files and server options

    /// <summary>CONTAINMENT = NONE | PARTIAL.</summary>
    private static readonly byte[] ContainmentValueTokens = TokenSet(TokenId.None, TokenId.Partial);

    /// <summary>File sizes: the size units (KB, MB, GB, TB), and what may follow a FILEGROWTH amount.</summary>
    private static readonly byte[] SizeUnitTokenSet = SizeUnitTokens;
    private static readonly byte[] size_unitSTARTS = SizeUnitTokens;
    private static readonly byte[] FileGrowthSuffixTokenSet = FileGrowthUnitTokens;

    /// <summary>The STATE values of an endpoint.</summary>
    private static readonly byte[] EndpointStateTokenSet = EndpointStateTokens;

    /// <summary>The IMPORTANCE values of a workload group.</summary>
    private static readonly byte[] ImportanceLevelTokens = ImportanceTokens;

    /// <summary>The classifier function name: NULL is tested apart; a name may start as other names do.</summary>
    private static readonly byte[] ClassifierNameTokens = ObjectNameStartTokens;

    /// <summary>CLUSTER_TYPE = WSFC | EXTERNAL | NONE.</summary>
    private static readonly byte[] ClusterTypeTokens = TokenSet(TokenId.Wsfc, TokenId.External, TokenId.None);

    /// <summary>ALTER QUEUE: the single actions (REBUILD, REORGANIZE, MOVE TO).</summary>
    private static readonly byte[] QueueActionTokens = TokenSet(TokenId.Rebuild, TokenId.Reorganize, TokenId.Move);

    /// <summary>External table options: the reject options (REJECT_TYPE, REJECT_VALUE, REJECT_SAMPLE_VALUE, REJECTED_ROW_LOCATION).</summary>
    private static readonly byte[] RejectOptionTokens = TokenSet(
        TokenId.Reject_Type, TokenId.Reject_Value, TokenId.Reject_Sample_Value, TokenId.Rejected_Row_Location);

    /// <summary>The time units after a query-store threshold.</summary>
    private static readonly byte[] TimeUnitTokens = TokenSet(TokenId.Days, TokenId.Hours, TokenId.Minutes, TokenId.Seconds);

    /// <summary>The truncate modes of a page-check call (REPAIR_ALLOW_DATA_LOSS, REPAIR_FAST, REPAIR_REBUILD).</summary>
    private static readonly byte[] TruncateModeTokens = TokenSet(TokenId.Repair_Allow_Data_Loss, TokenId.Repair_Fast, TokenId.Repair_Rebuild);

    /// <summary>UPDATE STATISTICS / CREATE STATISTICS: the options (FULLSCAN, SAMPLE, RESAMPLE, NORECOMPUTE, INCREMENTAL, ...).</summary>
    private new static readonly byte[] StatisticsOptionStartTokens = TokenSet(
        TokenId.Fullscan, TokenId.Sample, TokenId.Norecompute, TokenId.Incremental, TokenId.Maxdop, TokenId.Auto_Drop,
        TokenId.Persist_Sample_Percent, TokenId.Stats_Stream, TokenId.Rowcount, TokenId.Pagecount, TokenId.Columns,
        TokenId.All, TokenId.Index, TokenId.Comma);

    /// <summary>ALTER SEQUENCE: the options after the first (as SequenceOptionStartTokens).</summary>
    private static readonly byte[] SequenceOptionTokens = SequenceOptionStartTokens;

    /// <summary>CREATE / ALTER SERVER AUDIT: the clauses after the name (TO, WITH, WHERE).</summary>
    private new static readonly byte[] AuditItemStartTokens = TokenSet(TokenId.To, TokenId.With, TokenId.Where);
}
