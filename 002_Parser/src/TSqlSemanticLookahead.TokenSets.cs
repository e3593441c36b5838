/*
 * Token sets of the T-SQL parsers: tables indexed by token id, where a nonzero entry marks a
 * member (callers test Set[(int)LookAheadToken.Id] != 0). Each set is written from what its
 * callers say it admits; the sets no file held are added here one by one as their callers are
 * brought in.
 */
using Parser.TSQL.Base;

internal abstract partial class TSqlSemanticLookahead
{
    /// <summary>
    /// A table as long as the highest token id plus one, with a 1 at each listed id.
    /// </summary>
    private protected static byte[] TokenSet(params TokenId[] ids)
    {
        var max = 0;
        foreach (var id in System.Enum.GetValues<TokenId>())
            if ((int) id > max) max = (int) id;

        var set = new byte[max + 1];
        foreach (var id in ids)
            set[(int) id] = 1;
        return set;
    }

    /// <summary>FETCH: the words that may open the orientation-and-FROM prefix.</summary>
    protected static readonly byte[] bcya = TokenSet(
        TokenId.Next, TokenId.Prior, TokenId.First, TokenId.Last, TokenId.Absolute, TokenId.Relative, TokenId.From);

    /// <summary>FETCH: the orientation words (NEXT, PRIOR, FIRST, LAST, ABSOLUTE n, RELATIVE n).</summary>
    protected static readonly byte[] bcyb = TokenSet(
        TokenId.Next, TokenId.Prior, TokenId.First, TokenId.Last, TokenId.Absolute, TokenId.Relative);

    /// <summary>The size units after a file or database size (KB, MB, GB, TB).</summary>
    protected static readonly byte[] SizeUnitTokens = TokenSet(TokenId.Kb, TokenId.Mb, TokenId.Gb, TokenId.Tb);

    /// <summary>Same units as SizeUnitTokens, as the Synapse database options name them.</summary>
    protected static readonly byte[] SizeUnitSet = SizeUnitTokens;

    /// <summary>Same units as SizeUnitTokens, for the file options of CREATE / ALTER DATABASE.</summary>
    protected static readonly byte[] FileSizeUnitTokens = SizeUnitTokens;

    /// <summary>What may follow a FILEGROWTH amount: a size unit or the percent sign.</summary>
    protected static readonly byte[] FileGrowthUnitTokens = TokenSet(
        TokenId.Kb, TokenId.Mb, TokenId.Gb, TokenId.Tb, TokenId.PercentageSign);

    /// <summary>The words that start a joined table after a table source.</summary>
    protected static readonly byte[] JoinFirstTokens = TokenSet(
        TokenId.Inner, TokenId.Left, TokenId.Right, TokenId.Full, TokenId.Cross, TokenId.Join, TokenId.Outer);

    /// <summary>LEFT, RIGHT and FULL, each of which takes an optional OUTER.</summary>
    protected static readonly byte[] OuterJoinFirstTokens = TokenSet(TokenId.Left, TokenId.Right, TokenId.Full);

    /// <summary>The join hints (LOOP, HASH, MERGE, REMOTE) written before JOIN.</summary>
    protected static readonly byte[] JoinHintFirstTokens = TokenSet(TokenId.Loop, TokenId.Hash, TokenId.Merge, TokenId.Remote);

    /// <summary>What continues a table source: PIVOT, UNPIVOT or a joined table.</summary>
    protected static readonly byte[] TableSourceContinuationTokens = TokenSet(
        TokenId.Pivot, TokenId.Unpivot,
        TokenId.Inner, TokenId.Left, TokenId.Right, TokenId.Full, TokenId.Cross, TokenId.Join, TokenId.Outer);

    /// <summary>The set operators between query expressions (UNION, EXCEPT, INTERSECT).</summary>
    protected static readonly byte[] SetOperatorTokens = TokenSet(TokenId.Union, TokenId.Except, TokenId.Intersect);

    /// <summary>OUT and OUTPUT after a procedure argument.</summary>
    protected static readonly byte[] OutputKeywordSet = TokenSet(TokenId.Out, TokenId.Output);

    /// <summary>The ROW / ROWS word of OFFSET ... FETCH.</summary>
    protected static readonly byte[] RowsKeywordTokens = TokenSet(TokenId.Row, TokenId.Rows);

    /// <summary>The FIRST / NEXT word of OFFSET ... FETCH.</summary>
    protected static readonly byte[] FirstNextKeywordTokens = TokenSet(TokenId.First, TokenId.Next);

    /// <summary>The TRIM specifiers (LEADING, TRAILING, BOTH).</summary>
    protected static readonly byte[] TrimSpecifierTokens = TokenSet(TokenId.Leading, TokenId.Trailing, TokenId.Both);

    /// <summary>FOR and FROM, interchangeable before the source of CREATE USER / LOGIN.</summary>
    protected static readonly byte[] ForOrFromSet = TokenSet(TokenId.For, TokenId.From);

    /// <summary>EXEC and EXECUTE.</summary>
    protected static readonly byte[] ExecuteKeywordTokens = TokenSet(TokenId.Exec, TokenId.Execute);

    /// <summary>PROC and PROCEDURE.</summary>
    protected static readonly byte[] ProcedureKeywordTokens = TokenSet(TokenId.Proc, TokenId.Procedure);

    /// <summary>INT and INTEGER, both the Int type.</summary>
    protected static readonly byte[] IntTypeTokens = TokenSet(TokenId.Int, TokenId.Integer);

    /// <summary>DECIMAL and DEC, both the Decimal type.</summary>
    protected static readonly byte[] DecimalTypeTokens = TokenSet(TokenId.Decimal, TokenId.Dec);

    /// <summary>The DECLARE CURSOR options the option loop reads.</summary>
    protected static readonly byte[] CursorOptionSet = TokenSet(
        TokenId.Local, TokenId.Global, TokenId.Forward_Only, TokenId.Scroll, TokenId.Static, TokenId.Keyset,
        TokenId.Dynamic, TokenId.Fast_Forward, TokenId.Read_Only, TokenId.Scroll_Locks, TokenId.Optimistic,
        TokenId.Type_Warning);

    /// <summary>The user sources that take an object name: CERTIFICATE, ASYMMETRIC KEY, LOGIN.</summary>
    protected static readonly byte[] UserSourceKindSet = TokenSet(TokenId.Certificate, TokenId.Asymmetric, TokenId.Login);

    /// <summary>The IMPORTANCE values of a workload group (LOW, MEDIUM, HIGH).</summary>
    protected static readonly byte[] ImportanceTokens = TokenSet(TokenId.Low, TokenId.Medium, TokenId.High);

    /// <summary>The STATE values of an endpoint (STARTED, STOPPED, DISABLED).</summary>
    protected static readonly byte[] EndpointStateTokens = TokenSet(TokenId.Started, TokenId.Stopped, TokenId.Disabled);

    /// <summary>Same values as EndpointStateTokens, under the name the Synapse endpoint parser uses.</summary>
    protected static readonly byte[] _endpointStateSymbols = EndpointStateTokens;

    /// <summary>The words that start a table constraint (CONSTRAINT, PRIMARY, UNIQUE, FOREIGN, CHECK).</summary>
    protected static readonly byte[] TableConstraintStartTokens = TokenSet(
        TokenId.Constraint, TokenId.Primary, TokenId.Unique, TokenId.Foreign, TokenId.Check);

    /// <summary>
    /// The tokens other than identifiers that start an object or table name: a temporary table
    /// (#t), a table variable (@t) and the leading dot of ".schema.name".
    /// </summary>
    protected static readonly byte[] ObjectNameStartTokens = TokenSet(TokenId.TempVar, TokenId.LocalVar, TokenId.Dot);

    /// <summary>Same tokens as ObjectNameStartTokens, before a table name in a FROM clause.</summary>
    protected static readonly byte[] TableNameFirstTokens = ObjectNameStartTokens;

    /// <summary>
    /// The tokens other than identifiers that start a value: literals, variables, a parenthesis,
    /// a sign, NULL, CASE, the conversion and null functions written as keywords, LEFT / RIGHT as
    /// functions and the niladic user and time functions. Callers test the identifier and
    /// function-call predicates beside it.
    /// </summary>
    protected static readonly byte[] TermStartTokens = TokenSet(
        TokenId.IntegerLiteral, TokenId.RealLiteral, TokenId.MoneyLiteral, TokenId.HexIntegerLiteral,
        TokenId.StringLiteral, TokenId.LocalVar, TokenId.OpenParen, TokenId.Addition, TokenId.Subtraction,
        TokenId.BitwiseNot, TokenId.Null, TokenId.Case, TokenId.Cast, TokenId.Convert, TokenId.Try_Cast,
        TokenId.Try_Convert, TokenId.Coalesce, TokenId.Nullif, TokenId.Left, TokenId.Right,
        TokenId.Current_Timestamp, TokenId.Current_User, TokenId.Session_User, TokenId.System_User,
        TokenId.User, TokenId.Next);

    /// <summary>What starts an expression: a value (TermStartTokens), NOT, EXISTS or the full-text predicates CONTAINS and FREETEXT.</summary>
    protected static readonly byte[] ExpressionStartTokens = Union(TermStartTokens, TokenSet(TokenId.Not, TokenId.Exists, TokenId.Contains, TokenId.Freetext));

    /// <summary>Same tokens as ExpressionStartTokens, under the name some callers use.</summary>
    protected static readonly byte[] ExpressionStartSet = ExpressionStartTokens;

    /// <summary>The literal tokens (numbers, money, binary and string literals).</summary>
    protected static readonly byte[] LiteralFirstSet = TokenSet(
        TokenId.IntegerLiteral, TokenId.RealLiteral, TokenId.MoneyLiteral, TokenId.HexIntegerLiteral,
        TokenId.StringLiteral);

    /// <summary>What starts a signed scalar: a literal or a sign.</summary>
    protected static readonly byte[] SignedScalarFirstSet = Union(LiteralFirstSet, TokenSet(TokenId.Addition, TokenId.Subtraction));

    /// <summary>What starts a select list element: an expression, or * for all columns.</summary>
    protected static readonly byte[] _selectElementStartSymbols = Union(ExpressionStartTokens, TokenSet(TokenId.Multiplication));

    /// <summary>
    /// The keywords that start a statement (a procedure body written without BEGIN ... END
    /// starts with one), and the statement terminator.
    /// </summary>
    protected static readonly byte[] StatementStartTokens = TokenSet(
        TokenId.Select, TokenId.Insert, TokenId.Update, TokenId.Delete, TokenId.Merge, TokenId.With,
        TokenId.Begin, TokenId.If, TokenId.While, TokenId.Declare, TokenId.Set, TokenId.Exec, TokenId.Execute,
        TokenId.Return, TokenId.Print, TokenId.Raiserror, TokenId.Throw, TokenId.Create, TokenId.Alter,
        TokenId.Drop, TokenId.Truncate, TokenId.Grant, TokenId.Deny, TokenId.Revoke, TokenId.Use,
        TokenId.Goto, TokenId.Break, TokenId.Continue, TokenId.Waitfor, TokenId.Open, TokenId.Close,
        TokenId.Fetch, TokenId.Deallocate, TokenId.Commit, TokenId.Rollback, TokenId.Save, TokenId.Kill,
        TokenId.Backup, TokenId.Restore, TokenId.Dbcc, TokenId.Checkpoint, TokenId.Readtext,
        TokenId.Writetext, TokenId.Updatetext, TokenId.Bulk, TokenId.Enable, TokenId.Disable, TokenId.Get,
        TokenId.Send, TokenId.Receive, TokenId.Reconfigure, TokenId.Shutdown, TokenId.Setuser,
        TokenId.Revert, TokenId.Move, TokenId.Semicolon, TokenId.LabelName, TokenId.Go);

    /// <summary>Same words as TableConstraintStartTokens, in a table element list.</summary>
    protected static readonly byte[] ConstraintStartSet = TableConstraintStartTokens;

    /// <summary>What starts an index (INDEX) or a table constraint in a table element list.</summary>
    protected static readonly byte[] IndexOrConstraintStartSet = Union(ConstraintStartSet, TokenSet(TokenId.Index));

    /// <summary>
    /// What continues a table element list after an element: a comma, or an index or constraint
    /// written without one.
    /// </summary>
    protected static readonly byte[] TableElementLoopSet = Union(IndexOrConstraintStartSet, TokenSet(TokenId.Comma));

    /// <summary>A table marking the ids marked in either table.</summary>
    private protected static byte[] Union(byte[] first, byte[] second)
    {
        var set = (byte[]) first.Clone();
        for (var i = 0; i < set.Length; i++)
            set[i] |= second[i];
        return set;
    }

    /// <summary>DBCC SHRINKFILE / SHRINKDATABASE: the option after the target size (EMPTYFILE, NOTRUNCATE, TRUNCATEONLY).</summary>
    protected static readonly byte[] ShrinkOptionTokens = TokenSet(TokenId.Emptyfile, TokenId.Notruncate, TokenId.Truncateonly);

    /// <summary>KILL: the literal targets, a session id or a unit-of-work id string (other forms are tested apart).</summary>
    protected static readonly byte[] KillTargetTokens = TokenSet(TokenId.IntegerLiteral, TokenId.StringLiteral, TokenId.LocalVar);

    /// <summary>The style argument after a comma in a one-argument conversion function: a number.</summary>
    protected static readonly byte[] StyleTokens = TokenSet(TokenId.IntegerLiteral);

    /// <summary>CREATE / ALTER SEQUENCE: the words that open a sequence option (as ParseSequenceOption dispatches them).</summary>
    protected static readonly byte[] SequenceOptionStartTokens = TokenSet(
        TokenId.Start, TokenId.Restart, TokenId.Increment, TokenId.Minvalue, TokenId.Maxvalue, TokenId.Cycle, TokenId.Cache, TokenId.No);

    // The sets below are the ones the Synapse parser (TSqlClauseParser) reads; each is written from
    // the branch it guards (the cases or the parser called under it).

    /// <summary>The words after BEGIN that start a statement: TRAN/TRANSACTION, DISTRIBUTED, TRY, ATOMIC.</summary>
    protected static readonly byte[] BeginStatementTokens = Union(StatementStartTokens, TokenSet(
        TokenId.Tran, TokenId.Transaction, TokenId.Distributed, TokenId.Try, TokenId.Atomic, TokenId.End));

    /// <summary>What may start a statement in a script: the statement keywords, or a parenthesized SELECT.</summary>
    protected static readonly byte[] ScriptStatementStartTokens = Union(StatementStartTokens, TokenSet(TokenId.OpenParen));

    /// <summary>A unary operator: +, - or ~.</summary>
    protected static readonly byte[] _unaryExpressionStartFirst = TokenSet(TokenId.Addition, TokenId.Subtraction, TokenId.BitwiseNot);

    /// <summary>What starts a signed primary (ParseSignedPrimary): a sign or a numeric literal.</summary>
    protected static readonly byte[] SignedPrimaryStartTokens = Union(_unaryExpressionStartFirst, TokenSet(
        TokenId.IntegerLiteral, TokenId.RealLiteral, TokenId.MoneyLiteral, TokenId.HexIntegerLiteral));

    /// <summary>Same as SignedPrimaryStartTokens: what starts a signed value (ParseSignedScalar), a sign or a number.</summary>
    protected static readonly byte[] CanStartSignedScalar = SignedPrimaryStartTokens;

    /// <summary>Same as SignedPrimaryStartTokens, where an operand is tested for the signed primary route.</summary>
    protected static readonly byte[] _expressionStartSymbols = SignedPrimaryStartTokens;

    /// <summary>The additive operators: +, -, &amp;, |, ^.</summary>
    protected static readonly byte[] AdditiveOperatorTokens = TokenSet(
        TokenId.Addition, TokenId.Subtraction, TokenId.BitwiseAnd, TokenId.BitwiseOr, TokenId.BitwiseXor);

    /// <summary>The multiplicative operators: *, /, %.</summary>
    protected static readonly byte[] MultiplicativeOperatorTokens = TokenSet(TokenId.Multiplication, TokenId.Division, TokenId.PercentageSign);

    /// <summary>The literals ParseLiteral reads: numbers, money, binary, strings and NULL.</summary>
    protected static readonly byte[] LiteralOrNullStartTokens = Union(LiteralFirstSet, TokenSet(TokenId.Null));

    /// <summary>The niladic date and time functions.</summary>
    protected static readonly byte[] NiladicDateFunctionTokens = TokenSet(
        TokenId.Getdate, TokenId.Getutcdate, TokenId.Sysdatetime, TokenId.Sysdatetimeoffset, TokenId.Sysutcdatetime,
        TokenId.Current_Timezone, TokenId.Current_Timestamp);

    /// <summary>The niladic user functions.</summary>
    protected static readonly byte[] _simpleExpressionStartSymbols = TokenSet(
        TokenId.Current_Timestamp, TokenId.Current_User, TokenId.Session_User, TokenId.System_User, TokenId.User);

    /// <summary>The size units that may follow a size value.</summary>
    protected static readonly byte[] _valueExpressionPostfixSizeFollow = SizeUnitTokens;

    /// <summary>The built-in type keywords the data type parser names.</summary>
    protected static readonly byte[] BuiltInTypeTokens = TokenSet(
        TokenId.Bigint, TokenId.Bit, TokenId.Date, TokenId.Datetime, TokenId.Datetime2, TokenId.Dec, TokenId.Decimal,
        TokenId.Float, TokenId.Int, TokenId.Integer, TokenId.Money, TokenId.Numeric, TokenId.Real,
        TokenId.Smalldatetime, TokenId.Smallint, TokenId.Smallmoney, TokenId.Tinyint);

    /// <summary>Same as BuiltInTypeTokens, where a data type may start.</summary>
    protected static readonly byte[] DataTypeStartTokens = BuiltInTypeTokens;

    /// <summary>What starts a qualified (type, column, object) name besides an identifier.</summary>
    protected static readonly byte[] TypeNameStartTokens = ObjectNameStartTokens;

    /// <summary>Same as ObjectNameStartTokens, for a column reference.</summary>
    protected static readonly byte[] ColumnReferenceStartTokens = ObjectNameStartTokens;

    /// <summary>Same as ObjectNameStartTokens, for an identifier.</summary>
    protected static readonly byte[] IdentifierStartSet = ObjectNameStartTokens;


    /// <summary>Same as ObjectNameStartTokens, for a key or stoplist name.</summary>
    protected static readonly byte[] KeyNameStartTokens = ObjectNameStartTokens;

    /// <summary>Same as ObjectNameStartTokens, for a stoplist source.</summary>
    protected static readonly byte[] StoplistSourceTokens = ObjectNameStartTokens;

    /// <summary>The limited table hints.</summary>
    protected static readonly byte[] TableHintFirstTokens = TokenSet(
        TokenId.Fastfirstrow, TokenId.Holdlock, TokenId.Ignore_Constraints, TokenId.Ignore_Triggers,
        TokenId.Keepdefaults, TokenId.Keepidentity, TokenId.Noexpand, TokenId.Nolock, TokenId.Nowait,
        TokenId.Paglock, TokenId.Readcommitted, TokenId.Readcommittedlock, TokenId.Readpast,
        TokenId.Repeatableread, TokenId.Rowlock, TokenId.Serializable, TokenId.Snapshot, TokenId.Tablock,
        TokenId.Tablockx, TokenId.Updlock, TokenId.Xlock, TokenId.Index);

    /// <summary>The table hints, and the comma between them (the list loop eats it).</summary>
    protected static readonly byte[] TableHintClauseFirstTokens = Union(TableHintFirstTokens, TokenSet(TokenId.Comma));

    /// <summary>Options of UPDATE STATISTICS, and the comma between them.</summary>
    protected static readonly byte[] StatisticsOptionStartTokens = TokenSet(
        TokenId.Comma, TokenId.Fullscan, TokenId.Sample, TokenId.Norecompute, TokenId.Incremental);

    /// <summary>
    /// The rowset functions that may stand as a table source or INSERT target, the three ParseRowsetFunction
    /// reads (OPENXML, OPENJSON and PREDICT have their own branches in the table source readers).
    /// </summary>
    protected static readonly byte[] RowsetFunctionFirstTokens = TokenSet(
        TokenId.Openrowset, TokenId.Openquery, TokenId.Opendatasource);

    /// <summary>Same as RowsetFunctionFirstTokens, for the INSERT target.</summary>
    protected static readonly byte[] RowsetFunctionStartTokens = RowsetFunctionFirstTokens;

    /// <summary>What a function used as a table source may start with besides a name: the scope qualifier.</summary>
    protected static readonly byte[] UserDefinedFunctionFirstTokens = ObjectNameStartTokens;

    /// <summary>The column constraint words of a column definition.</summary>
    protected static readonly byte[] ColumnConstraintStartTokens = TokenSet(
        TokenId.Constraint, TokenId.Primary, TokenId.Unique, TokenId.Check, TokenId.References, TokenId.Foreign,
        TokenId.Default, TokenId.Clustered, TokenId.Nonclustered);

    /// <summary>The column options of ALTER COLUMN: CONSTRAINT, DEFAULT.</summary>
    protected static readonly byte[] ColumnOptionStartTokens = TokenSet(TokenId.Constraint, TokenId.Default);

    /// <summary>The column attributes that follow an ALTER COLUMN definition without separators.</summary>
    protected static readonly byte[] AlterColumnItemStartTokens = TokenSet(
        TokenId.Sparse, TokenId.Masked, TokenId.Hidden, TokenId.Rowguidcol, TokenId.Persisted, TokenId.Filestream,
        TokenId.Encrypted, TokenId.Generated);

    /// <summary>A frame bound that starts with UNBOUNDED, CURRENT ROW or a count.</summary>
    protected static readonly byte[] PrecedingFrameBoundStartTokens = TokenSet(
        TokenId.Unbounded, TokenId.Current, TokenId.IntegerLiteral);


    /// <summary>ASC or DESC after an ordering expression.</summary>
    protected static readonly byte[] SortDirectionTokens = TokenSet(TokenId.Asc, TokenId.Desc);

    /// <summary>The time units after a retention threshold.</summary>
    protected static readonly byte[] RetentionUnitTokens = TokenSet(TokenId.Days, TokenId.Hours, TokenId.Minutes);

    /// <summary>The change tracking options.</summary>
    protected static readonly byte[] ChangeTrackingOptionTokens = TokenSet(TokenId.Change_Retention, TokenId.Auto_Cleanup);


    /// <summary>An argument's leading words besides an expression: DEFAULT, OUTPUT.</summary>
    protected static readonly byte[] ArgumentStartSet = TokenSet(TokenId.Default, TokenId.Out, TokenId.Output);

    /// <summary>
    /// What starts an argument (EXECUTE arguments, call arguments): a quantifier (ALL, DISTINCT),
    /// DEFAULT, or the first token of a value (literal, variable, sign, parenthesis, NULL, CASE, ...).
    /// </summary>
    protected static readonly byte[] ArgumentStartTokens = Union(TermStartTokens, TokenSet(TokenId.All, TokenId.Distinct, TokenId.Default));

    /// <summary>What starts an EXECUTE module call besides a name: a variable holding the module.</summary>
    protected static readonly byte[] ModuleCallStartTokens = TokenSet(TokenId.LocalVar);

    /// <summary>A variable that may lead an optional clause.</summary>
    protected static readonly byte[] OptionalVariableLeadTokens = TokenSet(TokenId.LocalVar, TokenId.TempVar);

    /// <summary>What a SELECT option list item starts with: XMLNAMESPACES or a variable.</summary>
    protected static readonly byte[] SelectOptionStartTokens = TokenSet(TokenId.Xmlnamespaces, TokenId.LocalVar, TokenId.TempVar);

    /// <summary>GROUP BY items that start with a keyword: ALL, CUBE, ROLLUP, and a parenthesized group.</summary>
    protected static readonly byte[] GroupByItemStartTokens = TokenSet(TokenId.All, TokenId.Cube, TokenId.Rollup, TokenId.OpenParen);

    /// <summary>The query hints of OPTION ( ... ).</summary>
    protected static readonly byte[] CanStartQueryHintOption = TokenSet(
        TokenId.Hash, TokenId.Order, TokenId.Concat, TokenId.Union, TokenId.Merge, TokenId.Loop, TokenId.Group,
        TokenId.Force, TokenId.Maxdop, TokenId.Recompile, TokenId.Optimize, TokenId.Fast, TokenId.Label);

    /// <summary>The distribution values of a table: HASH, ROUND_ROBIN, REPLICATE.</summary>
    protected static readonly byte[] ClusterTypeValueTokens = TokenSet(TokenId.Hash, TokenId.Round_Robin, TokenId.Replicate);

    /// <summary>CLUSTERED or NONCLUSTERED before an index kind.</summary>
    protected static readonly byte[] _clStartSymbols = TokenSet(TokenId.Clustered, TokenId.Nonclustered, TokenId.Index);

    /// <summary>The modules CREATE OR ALTER / CREATE may name: function, procedure, trigger, view.</summary>
    protected static readonly byte[] _createOrReplaceStartSymbols = TokenSet(
        TokenId.Function, TokenId.Proc, TokenId.Procedure, TokenId.Trigger, TokenId.View, TokenId.Materialized);

    /// <summary>What an expression in an option may start with besides a name: a variable, a dot, '('.</summary>
    protected static readonly byte[] _esStartSymbols = TokenSet(TokenId.LocalVar, TokenId.TempVar, TokenId.Dot, TokenId.OpenParen);

    /// <summary>The body of a module: EXTERNAL NAME, or a statement.</summary>
    protected static readonly byte[] ProcedureBodyStartTokens = Union(StatementStartTokens, TokenSet(TokenId.External));

    /// <summary>The three-argument call's leading value: a literal, a variable or a sign.</summary>
    protected static readonly byte[] TripleArgumentFirstSet = Union(SignedScalarFirstSet, TokenSet(TokenId.LocalVar, TokenId.BitwiseNot));

    /// <summary>What may follow CREATE USER name: FOR/FROM LOGIN, CERTIFICATE, ASYMMETRIC KEY, EXTERNAL PROVIDER, WITHOUT LOGIN.</summary>
    protected static readonly byte[] CreateUserSourceStartSet = TokenSet(
        TokenId.For, TokenId.From, TokenId.Without, TokenId.External);

    /// <summary>The authentication word after WINDOWS: NEGOTIATE, KERBEROS, NTLM.</summary>
    protected static readonly byte[] WindowsAuthOptionSet = TokenSet(TokenId.Negotiate, TokenId.Kerberos, TokenId.Ntlm);

    /// <summary>The options of a symmetric key.</summary>
    protected static readonly byte[] SymmetricKeyOptionStartTokens = TokenSet(
        TokenId.Key_Source, TokenId.Identity_Value, TokenId.Algorithm, TokenId.Provider_Key_Name, TokenId.Creation_Disposition);

    /// <summary>The audit specification actions: ADD, DROP.</summary>
    protected static readonly byte[] AuditItemStartTokens = TokenSet(TokenId.Add, TokenId.Drop);

    /// <summary>What OPEN may name besides a cursor: MASTER KEY, SYMMETRIC KEY.</summary>
    protected static readonly byte[] OpenKeyKindTokens = TokenSet(TokenId.Master, TokenId.Symmetric);

    /// <summary>
    /// Built-in calls whose parenthesized part is not a plain argument list (CAST/CONVERT/PARSE with
    /// AS or USING, TRIM ... FROM, NEXT VALUE FOR, EXISTS (query), the full-text table functions,
    /// IDENTITY (type, ...), UPDATE (column), STRING_AGG ... WITHIN GROUP, $PARTITION.f(x)): the
    /// keywords a T-SQL function-expression dispatch reads with a parser of its own.
    /// </summary>
    protected static readonly byte[] _specialFormFunctionTokens = TokenSet(
        TokenId.Cast, TokenId.Try_Cast, TokenId.Convert, TokenId.Try_Convert, TokenId.Parse, TokenId.Try_Parse,
        TokenId.Trim, TokenId.Exists, TokenId.Containstable, TokenId.Freetexttable, TokenId.Identity,
        TokenId.Update, TokenId.String_Agg, TokenId.DollarPartition);

    /// <summary>
    /// The keywords the SQL Server and Sybase function-call dispatches (ParseFunctionCall(out
    /// TypedNodeBase), ParseFunctionCallExpression) read, told by token kind: the function name sets
    /// of this class are hidden words.
    /// </summary>
    protected static readonly byte[] BuiltInCallTokens = Union(_specialFormFunctionTokens, TokenSet(
        TokenId.Contains, TokenId.Freetext, TokenId.Left, TokenId.Right, TokenId.Charindex,
        TokenId.Percentile_Cont, TokenId.Percentile_Disc, TokenId.Approx_Percentile_Cont,
        TokenId.Approx_Percentile_Disc, TokenId.Row_Number, TokenId.Rank, TokenId.Dense_Rank, TokenId.Ntile,
        TokenId.Cume_Dist, TokenId.First_Value, TokenId.Lag, TokenId.Last_Value, TokenId.Lead,
        TokenId.Percent_Rank, TokenId.Isjson, TokenId.Json_Object));
}
