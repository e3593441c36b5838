/*
 * Rewrites Oracle ROWNUM filters of a query block into TOP clauses, changing the given QueryBlock
 * in place. ConvertRownumToTop first calls RemoveRownumOffsetPredicates, which drops ROWNUM
 * conditions that hold for every row and turns the WHERE into 1 = 0 when a condition holds for no
 * row. It then takes the row limit from an existing TOP, or from the first usable ROWNUM upper
 * bound in the WHERE, which TryExtractRownumBound finds. The limit goes into the TOP of a single
 * ordered derived subquery when FindDerivedSubqueryBlock finds one and no other filter remains;
 * otherwise it goes onto the block itself.
 */
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;

internal partial class AstConverter
{
    /// <summary>
    /// Example: WHERE ROWNUM &lt;= 10 AND x = 1 leaves WHERE x = 1 and adds TOP 10 to this block,
    /// while WHERE ROWNUM &lt; 5 over FROM (SELECT ... ORDER BY c) puts a TOP of 5 - 1 on the inner
    /// query and no TOP here.
    /// </summary>
    private static void ConvertRownumToTop(QueryBlock a)
    {
        // This runs first so that ROWNUM <= 10 AND ROWNUM > 0 becomes ROWNUM <= 10 before
        // extraction; otherwise the leftover ROWNUM > 0 would stop the rewrite below.
        RemoveRownumOffsetPredicates(a);

        Expression? scanLimit;
        bool canPush;

        if (a.Top?.Expression is { } explicitTop)
        {
            // An existing TOP is used as the limit
            scanLimit = explicitTop;
            // With an explicit TOP, the WHERE is not inspected for a bound.
            canPush = a.Where is null;
        }
        else if (a.Where?.Expression is { } limitExpression
                 && TryExtractRownumBound(limitExpression, out scanLimit, out var remainingWhere)
                 && scanLimit is not null)
        {
            // Only one ROWNUM bound is taken, so if another ROWNUM condition remains, the block is
            // left as it is; the WHERE has not been changed yet at this point.
            if (remainingWhere is not null
                && remainingWhere.HasDescendantOfType<RownumExpression>())
                return;

            a.Where = remainingWhere is null
                ? null
                : new WhereClause(a.Where.TextRange)
                {
                    Expression = remainingWhere,
                };

            // A leftover filter must run on the outer rows before the limit applies, so in that
            // case the limit stays on this block.
            canPush = remainingWhere is null;
        }
        else
        {
            return;
        }

        // With no other filter left, the limit moves into the single ordered
        // derived subquery of FROM, provided that subquery has no TOP yet.
        if (canPush && FindDerivedSubqueryBlock(a) is { Top: null } innerQb)
        {
            // Moving the limit also clears the outer TOP, so the limit is applied once, inside the
            // subquery whose ORDER BY defines which rows come first.
            innerQb.Top = new Top(TextRange.Empty)
            {
                Expression = scanLimit,
            };
            a.Top = null;
            return;
        }

        // The ??= leaves an explicit TOP unchanged, since scanLimit came from it, and only adds a
        // TOP built from an extracted bound.
        a.Top ??= new Top(TextRange.Empty)
        {
            Expression = scanLimit,
        };
    }

    /// <summary>
    /// Removes ROWNUM predicates of the WHERE clause that admit either every row or no row.
    /// <para>
    /// Oracle's <c>ROWNUM</c> is assigned only to rows already admitted, so <c>ROWNUM &gt; 0</c>
    /// and <c>ROWNUM &gt;= 1</c> hold for every row and are dropped, while <c>ROWNUM &gt; n</c>
    /// (<c>n &gt;= 1</c>), <c>ROWNUM &gt;= n</c>, <c>ROWNUM = n</c> and <c>ROWNUM BETWEEN n AND m</c>
    /// (each with <c>n &gt;= 2</c>) never hold, and the whole WHERE becomes <c>1 = 0</c>.
    /// </para>
    /// </summary>
    private static void RemoveRownumOffsetPredicates(QueryBlock query)
    {
        // Returns at once when there is no WHERE or when the WHERE holds no ROWNUM anywhere.
        if (query.Where?.Expression is not { } whereExpr
            || !whereExpr.HasDescendantOfType<RownumExpression>())
        {
            return;
        }

        // Each conjunct is classified on its own; a ROWNUM condition nested inside another
        // expression, such as an OR, is classified NotOffset and kept.
        var conjuncts = SplitConjuncts(whereExpr).ToList();
        var kept = new List<Expression>();
        var needsImpossible = false;

        foreach (var conjunct in conjuncts)
        {
            // Example: ROWNUM >= 1 AND x = 1 keeps only x = 1, while ROWNUM > 3 AND x = 1 sets
            // needsImpossible.
            switch (ClassifyRownumOffset(conjunct))
            {
                case RownumOffsetKind.ZeroRows:
                    needsImpossible = true;
                    break;
                case RownumOffsetKind.AllRows:
                    break;
                default:
                    kept.Add(conjunct);
                    break;
            }
        }

        // When no conjunct is an offset, the WHERE object is left untouched.
        if (!needsImpossible && kept.Count == conjuncts.Count)
            return;

        // Any never-true conjunct makes the whole WHERE 1 = 0 and discards the rest; otherwise the
        // kept conjuncts are folded left, so [a, b, c] becomes (a AND b) AND c, all with the old
        // WHERE's text range.
        Expression? newWhere = needsImpossible
            ? BuildZeroRowsPredicate(whereExpr.TextRange)
            : kept.Count == 0
                ? null
                : kept.Aggregate((Expression left, Expression right) => new BinaryExpression(whereExpr.TextRange)
                {
                    LeftExpression = left,
                    OperatorType = OperatorType.And,
                    RightExpression = right,
                });

        // An empty result, such as a WHERE holding only ROWNUM > 0, removes the WHERE clause.
        query.Where = newWhere is null
            ? null
            : new WhereClause(query.Where!.TextRange)
            {
                Expression = newWhere,
            };
    }

    /// <summary>
    /// Only integer literal bounds are classified, so a ROWNUM compared with a column or an
    /// arithmetic expression stays NotOffset.
    /// </summary>
    private static RownumOffsetKind ClassifyRownumOffset(Expression expr)
    {
        // For BETWEEN, only the lower bound is read: ROWNUM BETWEEN 1 AND 5 is NotOffset and kept,
        // while ROWNUM BETWEEN 3 AND 5 is ZeroRows.
        if (expr is BetweenExpression { Expression: RownumExpression, LeftExpression: IntegerLiteral int1 })
            return int1.AsInt64() < 2L
                ? RownumOffsetKind.NotOffset
                : RownumOffsetKind.ZeroRows;

        if (expr is not BinaryExpression binary)
            return RownumOffsetKind.NotOffset;

        OperatorType effOp;
        Expression offset;

        if (binary.LeftExpression is RownumExpression)
        {
            effOp = binary.OperatorType;
            offset = binary.RightExpression;
        }
        else if (binary.RightExpression is RownumExpression)
        {
            // With ROWNUM on the right, the operator is mirrored, so 3 < ROWNUM is read as ROWNUM
            // > 3.
            effOp = InvertComparison(binary.OperatorType);
            offset = binary.LeftExpression;
        }
        else
        {
            return RownumOffsetKind.NotOffset;
        }

        if (offset is not IntegerLiteral lit)
            return RownumOffsetKind.NotOffset;

        var value = lit.AsInt64();

        // Examples: ROWNUM > 0 is AllRows, ROWNUM > 1 is ZeroRows, ROWNUM >= 1 is AllRows and
        // ROWNUM >= 2 is ZeroRows, as is ROWNUM = 2; a negative bound is AllRows, and <, <= and
        // = 1 are NotOffset, which leaves them for TryExtractRownumBound.
        return effOp switch
        {
            OperatorType.Equality           => value >= 2 ? RownumOffsetKind.ZeroRows : RownumOffsetKind.NotOffset,
            OperatorType.GreaterThan        => value >= 1 ? RownumOffsetKind.ZeroRows : RownumOffsetKind.AllRows,
            OperatorType.GreaterThanOrEqual => value >= 2 ? RownumOffsetKind.ZeroRows : RownumOffsetKind.AllRows,
            _                               => RownumOffsetKind.NotOffset,
        };
    }

    private static Expression BuildZeroRowsPredicate(TextRange pos) =>
        // 1 = 0
        new BinaryExpression(pos)
        {
            LeftExpression = IntegerLiteral.Build(1),
            OperatorType = OperatorType.Equality,
            RightExpression = IntegerLiteral.Build(0),
        };

    /// <summary>
    /// Returns the derived table's query block only when FROM has exactly one item, that item is a
    /// derived table (possibly inside parentheses), and its subquery has no joined queries and has
    /// an ORDER BY; otherwise it returns null and the limit stays on the outer block.
    /// </summary>
    private static QueryBlock? FindDerivedSubqueryBlock(QueryBlock query)
    {
        if (query.From?.Items is not { Length: 1 } items
            || items[0]?.TableReference is not { } tableReference)
        {
            return null;
        }

        // Nested parentheses are unwrapped, so FROM ((SELECT ...)) still qualifies.
        while (tableReference.Type == TableReferenceType.Parenthesized
               && tableReference.Parenthesized is { } inner)
        {
            tableReference = inner;
        }

        if (tableReference.Type != TableReferenceType.DerivedTable
            || tableReference.DerivedTable?.Subquery is not { } subquery)
        {
            return null;
        }

        if (subquery.JoinedQueries is { Length: > 0 })
            return null;

        // Without ORDER BY there is no defined order for the TOP to follow, so the limit is not
        // pushed.
        if (subquery.OrderBy is null)
            return null;

        return subquery.QueryBlock;
    }

    /// <summary>
    /// Searches an AND tree depth-first, left before right, for the first conjunct that is an upper
    /// bound on ROWNUM, returning it in limit and the tree without it in remaining; remaining is
    /// null when the bound was the whole expression.
    /// </summary>
    private static bool TryExtractRownumBound(Expression c, out Expression? limit, out Expression? remaining)
    {
        limit = null;
        remaining = c;

        if (c is BinaryExpression { OperatorType: OperatorType.And } conjunction)
        {
            // Example: x = 1 AND 10 >= ROWNUM fails on the left, then finds ROWNUM <= 10 on the
            // right, and remaining is x = 1 because CombineConjuncts drops the null side.
            if (TryExtractRownumBound(conjunction.LeftExpression, out limit, out var leftRest))
            {
                remaining = CombineConjuncts(leftRest, conjunction.RightExpression, conjunction);
                return true;
            }

            if (TryExtractRownumBound(conjunction.RightExpression, out limit, out var rightRest))
            {
                remaining = CombineConjuncts(conjunction.LeftExpression, rightRest, conjunction);
                return true;
            }

            return false;
        }

        if (c is not BinaryExpression binary)
            return false;

        OperatorType effOp;
        Expression? unknown;

        // Only a comparison with ROWNUM as a direct operand can supply a bound.
        if (binary.LeftExpression is RownumExpression)
        {
            effOp = binary.OperatorType;
            unknown = binary.RightExpression;
        }
        else if (binary.RightExpression is RownumExpression)
        {
            effOp = InvertComparison(binary.OperatorType);
            unknown = binary.LeftExpression;
        }
        else
        {
            return false;
        }

        if (unknown is null)
            return false;

        // ROWNUM = n and ROWNUM <= n both give the limit n, and ROWNUM < n gives n - 1; lower
        // bounds and other operators give no limit, and the search fails for this conjunct.
        switch (effOp)
        {
            case OperatorType.Equality:
            case OperatorType.LessThanOrEqual:
                limit = unknown;
                break;
            case OperatorType.LessThan:
                limit = BuildRownumMinusOne(unknown);
                break;
            default:
                limit = null;
                break;
        }

        if (limit is null)
            return false;

        // The whole conjunct became the limit, so nothing of it remains.
        remaining = null;
        return true;
    }

    /// <summary>
    /// Rejoins the two sides of an AND after one side lost its bound: a null side yields the other
    /// side, and two sides get a new node with the old operator and text range; for example, (x = 1
    /// AND ROWNUM &lt;= 5) AND y = 2 becomes x = 1 AND y = 2.
    /// </summary>
    private static Expression? CombineConjuncts(
        Expression? left,
        Expression? right,
        BinaryExpression old)
    {
        Expression? result = left is null
            ? right
            : right is null
                ? left
                : new BinaryExpression(old.TextRange)
                {
                    LeftExpression = left,
                    OperatorType = old.OperatorType,
                    RightExpression = right,
                };

        return result;
    }

    /// <summary>
    /// The subtraction is left as an expression and not folded, so ROWNUM &lt; 5 yields a TOP of 5
    /// - 1, and a non-literal bound works the same way.
    /// </summary>
    private static Expression BuildRownumMinusOne(Expression keepRows) =>
        // ROWNUM < n keeps n - 1 rows
        new BinaryExpression(TextRange.Empty)
        {
            LeftExpression = keepRows,
            OperatorType = OperatorType.Subtraction,
            RightExpression = IntegerLiteral.Build(1),
        };

    /// <summary>
    /// Mirrors the comparison when its operands are swapped; equality and any other operator map to
    /// themselves.
    /// </summary>
    private static OperatorType InvertComparison(OperatorType original) =>
        original switch
        {
            OperatorType.LessThan           => OperatorType.GreaterThan,
            OperatorType.LessThanOrEqual    => OperatorType.GreaterThanOrEqual,
            OperatorType.GreaterThan        => OperatorType.LessThan,
            OperatorType.GreaterThanOrEqual => OperatorType.LessThanOrEqual,
            _                               => original,
        };
}
