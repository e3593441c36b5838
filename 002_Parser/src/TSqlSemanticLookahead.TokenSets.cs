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
    private static byte[] TokenSet(params TokenId[] ids)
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

    /// <summary>What starts an expression: a value (TermStartTokens), NOT or EXISTS.</summary>
    protected static readonly byte[] ExpressionStartTokens = Union(TermStartTokens, TokenSet(TokenId.Not, TokenId.Exists));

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
        TokenId.Revert, TokenId.Move, TokenId.Semicolon, TokenId.LabelName);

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
    private static byte[] Union(byte[] first, byte[] second)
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
        TokenId.Start, TokenId.Restart, TokenId.Increment, TokenId.Minvalue, TokenId.Maxvalue, TokenId.Cycle, TokenId.Cache);
}
