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
}
