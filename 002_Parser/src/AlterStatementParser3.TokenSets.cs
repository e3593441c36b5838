/*
 * Token sets that only the Sybase parser names (its own spellings of the sets the SQL Server
 * parser names in AlterStatementParser.TokenSets.cs): tables indexed by token id, a nonzero entry
 * marking a member. Each is written from what its callers say it admits; where the meaning is
 * one the base class or the SQL Server list already spells out, the members are the same.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser3
{
    // ---- operators

    /// <summary>The operators of the additive level (+, -, and the bitwise AND that shares it).</summary>
    private static readonly byte[] AdditiveOperatorSet = TokenSet(TokenId.Addition, TokenId.Subtraction, TokenId.BitwiseAnd);

    /// <summary>The operators of the multiplicative level (*, /, %).</summary>
    private static readonly byte[] MultiplicativeOperatorSet = TokenSet(TokenId.Multiplication, TokenId.Division, TokenId.PercentageSign);

    /// <summary>The sign operators of a unary expression (+, -, ~).</summary>
    private static readonly byte[] UnaryOperatorStartSet = TokenSet(TokenId.Addition, TokenId.Subtraction, TokenId.BitwiseNot);

    /// <summary>Same signs as UnaryOperatorStartSet.</summary>
    private static readonly byte[] UnaryExpressionTokens = UnaryOperatorStartSet;

    /// <summary>
    /// A signed number (ParseUnaryOperand2: an optional sign, then the literal ParseNumericLiteral
    /// reads): the signs and the integer, real and hex literals.
    /// </summary>
    private static readonly byte[] UnaryOperandFirstSet = Union(UnaryOperatorStartSet,
        TokenSet(TokenId.IntegerLiteral, TokenId.RealLiteral, TokenId.HexIntegerLiteral));

    /// <summary>The assignment operators of SET @v op= value.</summary>
    private static readonly byte[] VariableAssignmentTokens = TokenSet(TokenId.Equality, TokenId.AdditionAssignment, TokenId.SubtractionAssignment, TokenId.MultiplicationAssignment,
        TokenId.DivisionAssignment, TokenId.ModuloAssignment, TokenId.AndAssignment, TokenId.XorAssignment, TokenId.OrAssignment);

    // ---- names, values and expressions

    /// <summary>Tokens other than identifiers that start a name: #temp, @var, a leading dot.</summary>
    private static readonly byte[] IdentifierFirstSet = ObjectNameStartTokens;

    /// <summary>As IdentifierFirstSet.</summary>
    private static readonly byte[] KeyNameFirstSet = ObjectNameStartTokens;

    /// <summary>As IdentifierFirstSet.</summary>
    private static readonly byte[] MultipartNameStart = ObjectNameStartTokens;

    /// <summary>As IdentifierFirstSet.</summary>
    private static readonly byte[] MultipartNameStartTokens = ObjectNameStartTokens;

    /// <summary>As IdentifierFirstSet.</summary>
    private static readonly byte[] QualifiedNameStartTokens = ObjectNameStartTokens;

    /// <summary>As IdentifierFirstSet.</summary>
    private static readonly byte[] NameStartTokens = ObjectNameStartTokens;

    /// <summary>As IdentifierFirstSet.</summary>
    private static readonly byte[] TableNameTokens = ObjectNameStartTokens;

    /// <summary>As IdentifierFirstSet.</summary>
    private static readonly byte[] InsertTargetStartTokens = ObjectNameStartTokens;

    /// <summary>WITH: what starts a common table expression besides a name (XMLNAMESPACES).</summary>
    private static readonly byte[] CommonTableExpressionStartTokens = Union(ObjectNameStartTokens, TokenSet(TokenId.Xmlnamespaces));

    /// <summary>EXEC: what starts a procedure name besides an identifier.</summary>
    private static readonly byte[] ProcedureCallStartSet = ObjectNameStartTokens;

    /// <summary>A transaction name after TRAN: a name or a variable.</summary>
    private static readonly byte[] TransactionNameStartTokens = TokenSet(TokenId.Identifier, TokenId.BracketedIdentifier, TokenId.LocalVar);

    /// <summary>What starts an expression besides identifiers and calls.</summary>
    private static readonly byte[] ExpressionFirstSet = ExpressionStartTokens;

    /// <summary>As ExpressionFirstSet.</summary>
    private static readonly byte[] ExpressionStartTokenFlags = ExpressionStartTokens;

    /// <summary>As ExpressionFirstSet.</summary>
    private static readonly byte[] ComparisonOperandStartTokens = ExpressionStartTokens;

    /// <summary>As ExpressionFirstSet.</summary>
    private static readonly byte[] GroupByStartTokens = ExpressionStartTokens;

    /// <summary>The number literals.</summary>
    private static readonly byte[] NumericLiteralFirstSet = TokenSet(TokenId.IntegerLiteral, TokenId.RealLiteral, TokenId.MoneyLiteral, TokenId.HexIntegerLiteral);

    /// <summary>As NumericLiteralFirstSet.</summary>
    private static readonly byte[] NumericLiteralTokens = NumericLiteralFirstSet;

    /// <summary>RAISERROR severity and state: a signed literal or a variable.</summary>
    private static readonly byte[] RaiseErrorValueStartTokens = Union(SignedScalarFirstSet, TokenSet(TokenId.LocalVar));

    /// <summary>The niladic system values written as keywords.</summary>
    private static readonly byte[] NiladicFunctionFirstSet = TokenSet(
        TokenId.Current_Timestamp, TokenId.Current_User, TokenId.Session_User, TokenId.System_User, TokenId.User);

    /// <summary>As NiladicFunctionFirstSet.</summary>
    private static readonly byte[] SystemFunctionFirstSet = NiladicFunctionFirstSet;

    /// <summary>The rowset functions that stand as a table source.</summary>
    private static readonly byte[] FunctionTableTokens = TokenSet(
        TokenId.Openrowset, TokenId.Opendatasource, TokenId.Openquery, TokenId.Openxml, TokenId.Openjson,
        TokenId.String_Split, TokenId.Generate_Series, TokenId.Predict);

    /// <summary>As FunctionTableTokens.</summary>
    private static readonly byte[] RowsetFunctionTokens = FunctionTableTokens;

    // ---- statements

    /// <summary>What starts a statement.</summary>
    private static readonly byte[] StatementFirstSet = StatementStartTokens;

    /// <summary>As StatementFirstSet.</summary>
    private static readonly byte[] StatementListStart = StatementStartTokens;

    /// <summary>What starts a module body written without BEGIN ... END: a statement.</summary>
    private static readonly byte[] ProcedureBodyStart = StatementStartTokens;

    /// <summary>After BEGIN: what starts the statements of a BEGIN ... END block.</summary>
    private static readonly byte[] BeginBlockTokens = StatementStartTokens;

    /// <summary>The object kinds CREATE may take OR ALTER before (OR marks the form).</summary>
    private static readonly byte[] CreateOrAlterFirstSet = TokenSet(
        TokenId.Or, TokenId.Function, TokenId.Trigger, TokenId.View, TokenId.Procedure, TokenId.Proc);

    /// <summary>EXEC and EXECUTE.</summary>
    private static readonly byte[] ExecuteKeywordSet = ExecuteKeywordTokens;

    /// <summary>PROC and PROCEDURE.</summary>
    private static readonly byte[] ProcedureKeywordStart = ProcedureKeywordTokens;

    /// <summary>OUT and OUTPUT.</summary>
    private static readonly byte[] OutputDirectionTokens = OutputKeywordSet;

    /// <summary>OPEN: the variable forms of a cursor name (a name otherwise).</summary>
    private static readonly byte[] SecurityNameStartTokens = TokenSet(TokenId.LocalVar, TokenId.TempVar);

    /// <summary>TRAN and TRANSACTION.</summary>
    private static readonly byte[] TransactionKeywordTokens = TokenSet(TokenId.Tran, TokenId.Transaction);

    /// <summary>CREATE ... INDEX: the index kinds.</summary>
    private static readonly byte[] IndexStartSet = TokenSet(
        TokenId.Unique, TokenId.Clustered, TokenId.Nonclustered, TokenId.Index, TokenId.Columnstore);

    // ---- tables, columns and types

    /// <summary>The built-in type keywords.</summary>
    private static readonly byte[] DataTypeFirstSet = TokenSet(
        TokenId.Bigint, TokenId.Int, TokenId.Integer, TokenId.Smallint, TokenId.Tinyint, TokenId.Bit, TokenId.Decimal,
        TokenId.Dec, TokenId.Numeric, TokenId.Money, TokenId.Smallmoney, TokenId.Float, TokenId.Real, TokenId.Datetime,
        TokenId.Smalldatetime, TokenId.Datetime2, TokenId.Datetimeoffset, TokenId.Date, TokenId.Time, TokenId.Char,
        TokenId.Varchar, TokenId.Nchar, TokenId.Nvarchar, TokenId.Text, TokenId.Ntext, TokenId.Binary, TokenId.Varbinary,
        TokenId.Image, TokenId.Uniqueidentifier, TokenId.Xml, TokenId.Cursor, TokenId.Table, TokenId.Timestamp,
        TokenId.Rowversion, TokenId.Sql_Variant);

    /// <summary>As DataTypeFirstSet.</summary>
    private static readonly byte[] DataTypeKeywordTokens = DataTypeFirstSet;

    /// <summary>DECIMAL and DEC.</summary>
    private static readonly byte[] DecimalTokens = DecimalTypeTokens;

    /// <summary>INT and INTEGER.</summary>
    private static readonly byte[] IntTokens = IntTypeTokens;

    /// <summary>The column options.</summary>
    private static readonly byte[] ColumnOptionFirstSet = TokenSet(
        TokenId.Collate, TokenId.Identity, TokenId.Not, TokenId.Null, TokenId.Rowguidcol, TokenId.Encrypted,
        TokenId.Filestream, TokenId.Masked, TokenId.Sparse, TokenId.Constraint, TokenId.Default, TokenId.Primary,
        TokenId.Unique, TokenId.Check, TokenId.Foreign, TokenId.References, TokenId.Generated, TokenId.Hidden,
        TokenId.Index);

    /// <summary>What starts a column constraint.</summary>
    private static readonly byte[] ColumnConstraintFirstSet = TokenSet(TokenId.Constraint, TokenId.Primary, TokenId.Unique, TokenId.Foreign, TokenId.References, TokenId.Check, TokenId.Default);

    /// <summary>What starts a table constraint.</summary>
    private static readonly byte[] ConstraintFirstSet = TableConstraintStartTokens;

    /// <summary>As ConstraintFirstSet.</summary>
    private static readonly byte[] TableConstraintFirstSet = TableConstraintStartTokens;

    /// <summary>As ConstraintFirstSet.</summary>
    private static readonly byte[] TableConstraintTokens = TableConstraintStartTokens;

    /// <summary>What starts a table element besides a column name: a table constraint or INDEX.</summary>
    private static readonly byte[] TableElementStartTokens = IndexOrConstraintStartSet;

    /// <summary>The relational index options.</summary>
    private static readonly byte[] IndexOptionFirstSet = TokenSet(
        TokenId.Pad_Index, TokenId.Fillfactor, TokenId.Sort_In_Tempdb, TokenId.Ignore_Dup_Key, TokenId.Statistics_Norecompute,
        TokenId.Statistics_Incremental, TokenId.Drop_Existing, TokenId.Online, TokenId.Allow_Row_Locks,
        TokenId.Allow_Page_Locks, TokenId.Optimize_For_Sequential_Key, TokenId.Maxdop, TokenId.Data_Compression,
        TokenId.Xml_Compression, TokenId.Resumable, TokenId.Max_Duration);

    /// <summary>As IndexOptionFirstSet.</summary>
    private static readonly byte[] RebuildIndexOptionStart = IndexOptionFirstSet;

    /// <summary>ALTER INDEX: the actions.</summary>
    private static readonly byte[] AlterIndexActionStart = TokenSet(
        TokenId.Rebuild, TokenId.Disable, TokenId.Reorganize, TokenId.Set, TokenId.Resume, TokenId.Pause, TokenId.Abort);

    /// <summary>The memory-optimized table options.</summary>
    private static readonly byte[] MemoryTableOptionTokens = TokenSet(TokenId.Memory_Optimized, TokenId.Durability);

    /// <summary>ASC and DESC.</summary>
    private static readonly byte[] OrderDirectionTokens = TokenSet(TokenId.Asc, TokenId.Desc);

    /// <summary>CHANGE_RETENTION units.</summary>
    private static readonly byte[] RetentionUnitSet = TokenSet(TokenId.Days, TokenId.Hours, TokenId.Minutes);

    /// <summary>ON and OFF.</summary>
    private static readonly byte[] AutoCleanupValueSet = TokenSet(TokenId.On, TokenId.Off);

    /// <summary>The sequence options.</summary>
    private static readonly byte[] SequenceOptionStart = SequenceOptionStartTokens;

    /// <summary>The statistics options.</summary>
    private static readonly byte[] StatisticsOptionTokens = TokenSet(
        TokenId.Fullscan, TokenId.Sample, TokenId.Norecompute, TokenId.Incremental, TokenId.Maxdop, TokenId.Auto_Drop,
        TokenId.Persist_Sample_Percent, TokenId.Stats_Stream, TokenId.Rowcount, TokenId.Pagecount, TokenId.Columns,
        TokenId.All, TokenId.Index, TokenId.Comma);

    // ---- from clause

    /// <summary>The words that continue a table source with a join.</summary>
    private static readonly byte[] JoinTokens = TokenSet(
        TokenId.Inner, TokenId.Left, TokenId.Right, TokenId.Full, TokenId.Cross, TokenId.Join, TokenId.Outer);

    /// <summary>LEFT, RIGHT and FULL.</summary>
    private static readonly byte[] OuterJoinTokens = OuterJoinFirstTokens;

    /// <summary>The join hints.</summary>
    private static readonly byte[] JoinHintTokens = JoinHintFirstTokens;

    /// <summary>The table hints of WITH (...).</summary>
    private static readonly byte[] TableHintTokens = TokenSet(
        TokenId.Index, TokenId.Forceseek, TokenId.Forcescan, TokenId.Holdlock, TokenId.Nolock, TokenId.Nowait,
        TokenId.Paglock, TokenId.Readcommitted, TokenId.Readpast, TokenId.Readuncommitted, TokenId.Repeatableread,
        TokenId.Rowlock, TokenId.Serializable, TokenId.Snapshot, TokenId.Tablock, TokenId.Tablockx, TokenId.Updlock,
        TokenId.Xlock, TokenId.Noexpand, TokenId.Keepidentity, TokenId.Keepdefaults, TokenId.Ignore_Constraints,
        TokenId.Ignore_Triggers, TokenId.Spatial_Window_Max_Cells, TokenId.Fastfirstrow, TokenId.Readcommittedlock, TokenId.Comma);

    /// <summary>As TableHintTokens.</summary>
    private static readonly byte[] TableHintLimitedTokens = TableHintTokens;

    /// <summary>The query hints of OPTION (...).</summary>
    private static readonly byte[] QueryHintStartTokens = TokenSet(
        TokenId.Hash, TokenId.Order, TokenId.Concat, TokenId.Merge, TokenId.Loop, TokenId.Force, TokenId.Keep,
        TokenId.Keepfixed, TokenId.Expand, TokenId.Fast, TokenId.Maxdop, TokenId.Maxrecursion, TokenId.Optimize,
        TokenId.Parameterization, TokenId.Recompile, TokenId.Robust, TokenId.Use, TokenId.Table, TokenId.Ignore_Nonclustered_Columnstore_Index,
        TokenId.Max_Grant_Percent, TokenId.Min_Grant_Percent, TokenId.No_Performance_Spool, TokenId.Querytraceon);

    /// <summary>The frame bounds before PRECEDING / FOLLOWING.</summary>
    private static readonly byte[] WindowFramePrecedingTokens = TokenSet(TokenId.Unbounded, TokenId.Current, TokenId.IntegerLiteral);

    /// <summary>FETCH orientations.</summary>
    private static readonly byte[] FetchOrientationTokens = bcyb;

    /// <summary>FETCH: what may stand before FROM.</summary>
    private static readonly byte[] FetchOrientationOrFromTokens = bcya;

    /// <summary>The DECLARE CURSOR options.</summary>
    private static readonly byte[] CursorOptionTokens = CursorOptionSet;

    // ---- logins, users, keys, databases and server options

    /// <summary>FOR and FROM.</summary>
    private static readonly byte[] ForOrFromTokens = ForOrFromSet;

    /// <summary>CERTIFICATE, ASYMMETRIC KEY, LOGIN.</summary>
    private static readonly byte[] UserSourceTokens = UserSourceKindSet;

    /// <summary>As UserSourceTokens.</summary>
    private static readonly byte[] LoginSourceTokens = UserSourceKindSet;

    /// <summary>What may follow a login password.</summary>
    private static readonly byte[] LoginPasswordSuffixStart = TokenSet(TokenId.Old_Password, TokenId.Must_Change, TokenId.Unlock);

    /// <summary>The word WINDOWS may take after it.</summary>
    private static readonly byte[] WindowsSuffixTokens = TokenSet(TokenId.Identifier, TokenId.StringLiteral);

    /// <summary>CREATE SYMMETRIC KEY ... WITH: the key options.</summary>
    private static readonly byte[] KeyOptionTokens = TokenSet(
        TokenId.Key_Source, TokenId.Algorithm, TokenId.Identity_Value, TokenId.Provider_Key_Name, TokenId.Creation_Disposition);

    /// <summary>CONTAINMENT = NONE | PARTIAL.</summary>
    private static readonly byte[] ContainmentOptionTokens = TokenSet(TokenId.None, TokenId.Partial);

    /// <summary>The size units.</summary>
    private static readonly byte[] SizeUnitFirstSet = SizeUnitTokens;

    /// <summary>The size units.</summary>
    private static readonly byte[] SizeUnitStartSet = SizeUnitTokens;

    /// <summary>What may follow a FILEGROWTH amount.</summary>
    private static readonly byte[] FileGrowthSuffixTokens = FileGrowthUnitTokens;

    /// <summary>DBCC SHRINK: the option after the target size.</summary>
    private static readonly byte[] SizeOptionTokens = ShrinkOptionTokens;

    /// <summary>The repair mode in the third place of a page-check call.</summary>
    private static readonly byte[] TrailingOptionTokenFlags = TokenSet(TokenId.Repair_Allow_Data_Loss, TokenId.Repair_Fast, TokenId.Repair_Rebuild);

    /// <summary>The STATE values of an endpoint.</summary>
    private static readonly byte[] StateValueTokens = EndpointStateTokens;

    /// <summary>The IMPORTANCE values of a workload group.</summary>
    private static readonly byte[] ImportanceFirstSet = ImportanceTokens;

    /// <summary>CLUSTER_TYPE = WSFC | EXTERNAL | NONE.</summary>
    private static readonly byte[] ClusterTypeTokens = TokenSet(TokenId.Wsfc, TokenId.External, TokenId.None);

    /// <summary>ALTER QUEUE: the single actions.</summary>
    private static readonly byte[] QueueActionStart = TokenSet(TokenId.Rebuild, TokenId.Reorganize, TokenId.Move);

    /// <summary>External table options: the reject options.</summary>
    private static readonly byte[] RejectOptionTokens = TokenSet(
        TokenId.Reject_Type, TokenId.Reject_Value, TokenId.Reject_Sample_Value, TokenId.Rejected_Row_Location);

    /// <summary>The time units after a threshold.</summary>
    private static readonly byte[] TimeUnitTokens = TokenSet(TokenId.Days, TokenId.Hours, TokenId.Minutes, TokenId.Seconds);

    /// <summary>CREATE / ALTER SERVER AUDIT: the clauses after the name.</summary>
    private static readonly byte[] AuditItemFirstSet = TokenSet(TokenId.To, TokenId.With, TokenId.Where);
}
