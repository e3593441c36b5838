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
}
