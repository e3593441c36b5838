/*
 * Parses expressions by precedence climbing: ParseBinaryExpression reads one operand, then keeps
 * folding operators whose level is at least the level the caller asked for. The levels, from
 * loosest to tightest, are AND (1), NOT (2), comparisons, IS NULL and the predicate words (3),
 * additive, concatenation, MOD and period operators (4), multiplicative (5) and unary signs (6).
 * The small wrapper methods only fix that starting level. Every routine reads tokens through the
 * shared cursor (PeekTokenKind, Advance, ExpectToken, Token, LookAheadToken) and reports failure
 * by returning false; nothing here rewinds tokens it has already consumed. ParseExtractFunction,
 * ParseFetchStatement and ParseNamedArguments reuse the same cursor and hand nested values to
 * ParseOrExpression.
 */
using Parser.Base;
using System.Linq;
using Parser.Teradata;
using Parser.Teradata.Ast;

#pragma warning disable 618, 1668, 162, 219

internal sealed partial class TeradataSemanticParser : Parser.Base.BaseSemantic
{
    /// <summary>
    /// Parses one expression whose operators all bind at least as tightly as minPrecedence and
    /// returns it in result. On any mismatch it returns false, and result stays null. Recursive
    /// calls pass a higher level for right-hand operands, which gives left-to-right grouping within
    /// a level. A call at level 6 accepts only a signed operand or a primary, because every binary
    /// operator ranks below 6.
    /// </summary>
    private bool ParseBinaryExpression(int minPrecedence, out Parser.Teradata.Ast.Expression result)
    {
        result = null;
        // Taken before any token is consumed, so every node built in this call has a range that
        // starts at the first token of the whole expression, including its left operand.
        var start = (LookAheadToken).StartOffset;
        Parser.Teradata.Ast.Expression current;
        var firstToken = PeekTokenKind();
        // A leading NOT is accepted only when the caller allows level 2 or looser. Its operand is
        // parsed at level 3, so NOT covers a comparison but stops before AND. For "NOT a = 1 AND
        // b" this gives (NOT (a = 1)) AND b when called at level 1.
        if ((minPrecedence <= 2) && (firstToken == Parser.Teradata.TokenId.Not))
        {
            Advance();
            Parser.Teradata.Ast.Expression negatedOperand;
            if (!ParseBinaryExpression(3, out negatedOperand))
            {
                return false;
            }
            // The NOT wrapper becomes the left operand for the loop below, which can still attach
            // an AND when minPrecedence is 1.
            current = new WrapperExpression(RangeFrom(start))
            {
                Operand = negatedOperand
            };
        }
        else if ((minPrecedence <= 6) && (firstToken == Parser.Teradata.TokenId.Addition || firstToken == Parser.Teradata.TokenId.Subtraction || firstToken == Parser.Teradata.TokenId.Prior))
        {
            // The guard above already ensured that the peeked token is +, - or PRIOR, and no token
            // is consumed in between, so the default branch cannot be reached from this path.
            var unaryOperator = Parser.Teradata.UnaryOperatorType.Invalid;
            switch (PeekTokenKind())
            {
                case Parser.Teradata.TokenId.Addition:
                    {
                        Advance();
                        unaryOperator = Parser.Teradata.UnaryOperatorType.Positive;
                        break;
                    }

                case Parser.Teradata.TokenId.Prior:
                    {
                        Advance();
                        unaryOperator = Parser.Teradata.UnaryOperatorType.Prior;
                        break;
                    }

                case Parser.Teradata.TokenId.Subtraction:
                    {
                        Advance();
                        unaryOperator = Parser.Teradata.UnaryOperatorType.Negative;
                        break;
                    }

                default:
                    {
                        return false;
                    }
            }
            Parser.Teradata.Ast.Expression unaryOperand;
            // The sign takes a single primary, not a binary expression, so it binds tighter than
            // every operator. "-a * b" parses as (-a) * b.
            if (!ParsePrimaryExpression(out unaryOperand))
            {
                return false;
            }
            var unary = new UnaryExpression2(RangeFrom(start));
            unary.Operand = unaryOperand;
            unary.SetOperatorType(unaryOperator);
            current = unary;
        }
        else if (!ParsePrimaryExpression(out current))
        {
            return false;
        }
        (current).EndOffset = (Token).EndOffset;

        // Each pass peeks at the next token, maps it to a level, and folds it into current when
        // the level is high enough. Because right operands are parsed at a tighter level,
        // operators on the same level group from the left.
        while (true)
        {
            var operatorToken = PeekTokenKind();
            // Maps the peeked token to a level: / and * give 5; +, -, concatenation, MOD and the
            // three period operators give 4; the six comparisons and IS give 3; AND gives 1; any
            // other token gives 0.
            var operatorPrecedence = ((operatorToken == Parser.Teradata.TokenId.Division) || (operatorToken == Parser.Teradata.TokenId.Multiplication)) ? 5 : ((operatorToken == Parser.Teradata.TokenId.Addition) || (operatorToken == Parser.Teradata.TokenId.Concatenation) || (operatorToken == Parser.Teradata.TokenId.Subtraction) || (operatorToken == Parser.Teradata.TokenId.Mod) || (operatorToken == Parser.Teradata.TokenId.P_Intersect) || (operatorToken == Parser.Teradata.TokenId.P_Normalize) || (operatorToken == Parser.Teradata.TokenId.P_Except)) ? 4 : ((operatorToken == Parser.Teradata.TokenId.Equality) || (operatorToken == Parser.Teradata.TokenId.GreaterThan) || (operatorToken == Parser.Teradata.TokenId.GreaterThanOrEqual) || (operatorToken == Parser.Teradata.TokenId.Inequality) || (operatorToken == Parser.Teradata.TokenId.LessThan) || (operatorToken == Parser.Teradata.TokenId.LessThanOrEqual) || (operatorToken == Parser.Teradata.TokenId.Is)) ? 3 : (operatorToken == Parser.Teradata.TokenId.And) ? 1 : 0;
            // A token outside the table (level 0 or 1) still gets level 3 when IsPredicateOperator
            // reports that a predicate starts here. This lets the words handled in case 3 join the
            // comparison level.
            var precedence = (operatorPrecedence < 3 && IsPredicateOperator()) ? 3 : operatorPrecedence;
            // Level 0 always ends the expression. An operator looser than the caller's minimum is
            // left for an outer call. For example, a level-4 call on "a + b = c" stops at "=" and
            // returns a + b.
            if ((precedence == 0 || precedence < minPrecedence))
            {
                break;
            }

            switch (precedence)
            {
                case 5:
                    {
                        // The expression built so far becomes the left operand, so "a / b * c" is
                        // folded as (a / b) * c over two passes.
                        Parser.Teradata.Ast.Expression left = current;
                        Parser.Teradata.OperatorType multiplicativeOperator;
                        switch (PeekTokenKind())
                        {
                            case Parser.Teradata.TokenId.Division:
                                {
                                    Advance();
                                    multiplicativeOperator = Parser.Teradata.OperatorType.Division;
                                    break;
                                }

                            case Parser.Teradata.TokenId.Multiplication:
                                {
                                    Advance();
                                    multiplicativeOperator = Parser.Teradata.OperatorType.Multiplication;
                                    break;
                                }

                            default:
                                {
                                    return false;
                                }
                        }
                        // The node's range starts at start, which covers the left operand as well
                        // as the operator.
                        var binary = new Parser.TSQL.Base.TeradataBinaryExpression(RangeFrom(start));
                        binary.SetOperatorKind(multiplicativeOperator);
                        binary.Left = left;
                        Parser.Teradata.Ast.Expression right;
                        // The right operand is parsed at level 6, so it is a single signed or
                        // primary operand. Any further * or / is picked up by the next loop pass,
                        // which keeps the grouping left-to-right.
                        if (!ParseBinaryExpression(6, out right))
                        {
                            return false;
                        }
                        binary.Right = right;
                        current = binary;
                        (current).EndOffset = (Token).EndOffset;
                        break;
                    }

                case 4:
                    {
                        // MOD and the period operators share level 4 with + and -. "a + b MOD c"
                        // therefore parses as (a + b) MOD c, and "a MOD b * c" as a MOD (b * c).
                        Parser.Teradata.Ast.Expression left = current;
                        Parser.Teradata.OperatorType additiveOperator;
                        switch (PeekTokenKind())
                        {
                            case Parser.Teradata.TokenId.Addition:
                                {
                                    Advance();
                                    additiveOperator = Parser.Teradata.OperatorType.Addition;
                                    break;
                                }

                            case Parser.Teradata.TokenId.Subtraction:
                                {
                                    Advance();
                                    additiveOperator = Parser.Teradata.OperatorType.Subtraction;
                                    break;
                                }

                            case Parser.Teradata.TokenId.Concatenation:
                                {
                                    Advance();
                                    additiveOperator = Parser.Teradata.OperatorType.Concatenation;
                                    break;
                                }

                            case Parser.Teradata.TokenId.Mod:
                                {
                                    Advance();
                                    additiveOperator = Parser.Teradata.OperatorType.Modulo;
                                    break;
                                }

                            case Parser.Teradata.TokenId.P_Intersect:
                                {
                                    Advance();
                                    additiveOperator = Parser.Teradata.OperatorType.PIntersect;
                                    break;
                                }

                            case Parser.Teradata.TokenId.P_Normalize:
                                {
                                    Advance();
                                    additiveOperator = Parser.Teradata.OperatorType.PNormalize;
                                    break;
                                }

                            case Parser.Teradata.TokenId.P_Except:
                                {
                                    Advance();
                                    additiveOperator = Parser.Teradata.OperatorType.PExcept;
                                    break;
                                }

                            default:
                                {
                                    return false;
                                }
                        }
                        var binary = new Parser.TSQL.Base.TeradataBinaryExpression(RangeFrom(start));
                        binary.SetOperatorKind(additiveOperator);
                        binary.Left = left;
                        Parser.Teradata.Ast.Expression right;
                        // The right side is parsed at level 5, so it absorbs * and / but not
                        // another + or -. "a + b * c" becomes a + (b * c), while "a - b - c"
                        // becomes (a - b) - c.
                        if (!ParseBinaryExpression(5, out right))
                        {
                            return false;
                        }
                        binary.Right = right;
                        current = binary;
                        (current).EndOffset = (Token).EndOffset;
                        break;
                    }

                case 3:
                    {
                        // Handles IS [NOT] NULL and, when IsPredicateOperator holds, [NOT]
                        // BETWEEN, LIKE or IN. Any comparison operators that follow are then
                        // folded. A plain "=" or "<" skips both first branches and goes straight
                        // to the comparison loop.
                        Parser.Teradata.Ast.Expression lowerBound = null;
                        Parser.Teradata.Ast.Expression upperBound = null;
                        StringLiteral2 escape = null;
                        var predicate = current;
                        var negated = false;
                        // This records where the IS keyword starts, before it is consumed. All
                        // predicate nodes, including IS NULL, use start.
                        var predicateStart = (LookAheadToken).StartOffset;
                        bool startsExpression;
                        // IS must be followed by NULL, optionally after NOT. "x IS NOT NULL" sets
                        // negated, and "x IS 5" makes ExpectToken fail, so the whole parse returns
                        // false.
                        if ((PeekTokenKind() == Parser.Teradata.TokenId.Is))
                        {
                            Advance();
                            if ((PeekTokenKind() == Parser.Teradata.TokenId.Not))
                            {
                                Advance();
                                negated = true;
                            }
                            if (!ExpectToken(Parser.Teradata.TokenId.Null))
                            {
                                return false;
                            }
                            var nullTest = new FlaggedExpression(RangeFrom(start))
                            {
                                Inner = predicate
                            };
                            nullTest.SetNegated(negated);
                            predicate = nullTest;
                        }
                        else if (IsPredicateOperator())
                        {
                            // A NOT in this position negates the predicate word that follows it,
                            // as in "x NOT LIKE 'a%'". It then has to be BETWEEN, LIKE or IN, or
                            // the default branch fails.
                            if ((PeekTokenKind() == Parser.Teradata.TokenId.Not))
                            {
                                Advance();
                                negated = true;
                            }
                            switch (PeekTokenKind())
                            {
                                case Parser.Teradata.TokenId.Between:
                                    {
                                        Advance();
                                        // Both bounds are parsed at level 4, so the AND between
                                        // them is not taken as a conjunction. For "x BETWEEN 1 AND
                                        // 5 AND y", the bounds are 1 and 5, and the second AND is
                                        // folded later by case 1.
                                        if (!ParseBinaryExpression(4, out lowerBound))
                                        {
                                            return false;
                                        }
                                        if (!ExpectToken(Parser.Teradata.TokenId.And))
                                        {
                                            return false;
                                        }
                                        if (!ParseBinaryExpression(4, out upperBound))
                                        {
                                            return false;
                                        }
                                        var between = new BetweenPredicate(RangeFrom(start));
                                        between.TestExpression = predicate;
                                        between.LowerBound = lowerBound;
                                        between.UpperBound = upperBound;
                                        between.SetNegated(negated);
                                        predicate = between;
                                        break;
                                    }

                                case Parser.Teradata.TokenId.Like:
                                    {
                                        Advance();
                                        Parser.Teradata.Ast.Expression pattern;
                                        // The pattern is parsed at level 4, so a following
                                        // comparison or AND is left for the loop.
                                        if (!ParseBinaryExpression(4, out pattern))
                                        {
                                            return false;
                                        }
                                        // ESCAPE takes a token read by ParseNameToken. Without
                                        // ESCAPE, escape stays null, and so does the node's
                                        // Modifier.
                                        if (PeekTokenKind() == Parser.Teradata.TokenId.Escape)
                                        {
                                            Advance();
                                            if (!ParseNameToken(out escape))
                                            {
                                                return false;
                                            }
                                        }
                                        // LIKE is stored as a ComparisonExpression whose Left is
                                        // the tested value and whose Right is the pattern, with
                                        // negation and escape set on the node.
                                        var like = new ComparisonExpression(RangeFrom(start))
                                        {
                                            Left = predicate,
                                            Right = pattern
                                        };
                                        like.SetNegated(negated);
                                        like.Modifier = escape;
                                        predicate = like;
                                        break;
                                    }

                                case Parser.Teradata.TokenId.In:
                                    {
                                        Advance();
                                        // A quantifier word directly after IN is consumed here
                                        // before the opening parenthesis.
                                        switch (PeekTokenKind())
                                        {
                                            case Parser.Teradata.TokenId.All:
                                            case Parser.Teradata.TokenId.Any:
                                            case Parser.Teradata.TokenId.Some:
                                                Advance();
                                                break;
                                        }
                                        // The IN node is created right after "(". Its end offset
                                        // is refreshed after the closing parenthesis by the loop's
                                        // end-offset update.
                                        if (!ExpectToken(Parser.Teradata.TokenId.OpenParen))
                                        {
                                            return false;
                                        }
                                        var inPredicate = new InPredicateNode(RangeFrom(start));
                                        inPredicate.Operand = predicate;
                                        inPredicate.SetIsNegated(negated);
                                        predicate = inPredicate;
                                        (predicate).EndOffset = (Token).EndOffset;
                                        // SELECT, WITH or SEL as the first token inside the
                                        // parentheses makes the contents a subquery, parsed by
                                        // ParseSelectStatement.
                                        if ((IsCurrentToken(Parser.Teradata.TokenId.Select) || IsCurrentToken(Parser.Teradata.TokenId.With) || IsCurrentToken(Parser.Teradata.TokenId.Sel)))
                                        {
                                            SubqueryExpression subquery;
                                            if (!ParseSelectStatement(out subquery))
                                            {
                                                return false;
                                            }
                                            inPredicate.Subquery = subquery;
                                        }
                                        else
                                        {
                                            // Decides whether the token can begin a list value.
                                            // Unlike the quantified list further down, NOT is not
                                            // in this set.
                                            switch (PeekTokenKind())
                                            {
                                                case Parser.Teradata.TokenId.Dot:
                                                case Parser.Teradata.TokenId.Identifier:
                                                case Parser.Teradata.TokenId.OpenParen:
                                                case Parser.Teradata.TokenId.QuotedIdentifier:
                                                case Parser.Teradata.TokenId.StringLiteral:
                                                case Parser.Teradata.TokenId.Addition:
                                                case Parser.Teradata.TokenId.IntegerLiteral:
                                                case Parser.Teradata.TokenId.Multiplication:
                                                case Parser.Teradata.TokenId.RealLiteral:
                                                case Parser.Teradata.TokenId.Subtraction:
                                                case Parser.Teradata.TokenId.Begin:
                                                case Parser.Teradata.TokenId.Case:
                                                case Parser.Teradata.TokenId.Date:
                                                case Parser.Teradata.TokenId.Default:
                                                case Parser.Teradata.TokenId.End:
                                                case Parser.Teradata.TokenId.Interval:
                                                case Parser.Teradata.TokenId.Null:
                                                case Parser.Teradata.TokenId.Period:
                                                case Parser.Teradata.TokenId.Prior:
                                                case Parser.Teradata.TokenId.Time:
                                                case Parser.Teradata.TokenId.Timestamp:
                                                case Parser.Teradata.TokenId.Exists:
                                                case Parser.Teradata.TokenId.Extract:
                                                case Parser.Teradata.TokenId.New:
                                                    startsExpression = true;
                                                    break;
                                                default:
                                                    startsExpression = false;
                                                    break;
                                            }
                                            // If no value can start here, the parse fails, so an
                                            // empty list such as "x IN ()" returns false.
                                            if (((startsExpression || IsCurrentToken(Parser.Teradata.TokenId.LeftBrace)) || IsCurrentToken(Parser.Teradata.TokenId.OpenBracket)) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                                            {
                                                Parser.Teradata.Ast.Expression firstValue;
                                                // Each list item is parsed at level 4, so items are
                                                // arithmetic or concatenation expressions separated
                                                // by commas, as in "IN (1, b + 2, 'z')". A
                                                // comparison inside an item stops it, and the
                                                // missing ")" then fails.
                                                if (!ParseBinaryExpression(4, out firstValue))
                                                {
                                                    return false;
                                                }
                                                inPredicate.Values.Add(firstValue);
                                                while ((PeekTokenKind() == Parser.Teradata.TokenId.Comma))
                                                {
                                                    Advance();
                                                    Parser.Teradata.Ast.Expression nextValue;
                                                    if (!ParseBinaryExpression(4, out nextValue))
                                                    {
                                                        return false;
                                                    }
                                                    inPredicate.Values.Add(nextValue);
                                                }
                                            }
                                            else
                                            {
                                                return false;
                                            }
                                        }
                                        if (!ExpectToken(Parser.Teradata.TokenId.CloseParen))
                                        {
                                            return false;
                                        }

                                        break;
                                    }

                                // IsPredicateOperator held, but the token after an optional NOT
                                // was none of BETWEEN, LIKE or IN, so the parse fails.
                                default:
                                    {
                                        return false;
                                    }
                            }
                        }

                        Parser.Teradata.TokenId comparisonToken;
                        // Comparisons are folded onto predicate in a loop, so an IS NULL, BETWEEN,
                        // LIKE or IN result can itself be compared, as in "x IS NULL = y".
                        while ((comparisonToken = PeekTokenKind()) == Parser.Teradata.TokenId.Equality || comparisonToken == Parser.Teradata.TokenId.GreaterThan || comparisonToken == Parser.Teradata.TokenId.GreaterThanOrEqual || comparisonToken == Parser.Teradata.TokenId.Inequality || comparisonToken == Parser.Teradata.TokenId.LessThan || comparisonToken == Parser.Teradata.TokenId.LessThanOrEqual)
                        {
                            Parser.Teradata.OperatorType comparisonOperator;
                            switch (PeekTokenKind())
                            {
                                case Parser.Teradata.TokenId.Equality:
                                    {
                                        Advance();
                                        comparisonOperator = Parser.Teradata.OperatorType.Equality;
                                        break;
                                    }

                                case Parser.Teradata.TokenId.GreaterThan:
                                    {
                                        Advance();
                                        comparisonOperator = Parser.Teradata.OperatorType.GreaterThan;
                                        break;
                                    }

                                case Parser.Teradata.TokenId.LessThan:
                                    {
                                        Advance();
                                        comparisonOperator = Parser.Teradata.OperatorType.LessThan;
                                        break;
                                    }

                                case Parser.Teradata.TokenId.GreaterThanOrEqual:
                                    {
                                        Advance();
                                        comparisonOperator = Parser.Teradata.OperatorType.GreaterThanOrEqual;
                                        break;
                                    }

                                case Parser.Teradata.TokenId.LessThanOrEqual:
                                    {
                                        Advance();
                                        comparisonOperator = Parser.Teradata.OperatorType.LessThanOrEqual;
                                        break;
                                    }

                                case Parser.Teradata.TokenId.Inequality:
                                    {
                                        Advance();
                                        comparisonOperator = Parser.Teradata.OperatorType.Inequality;
                                        break;
                                    }

                                default:
                                    {
                                        return false;
                                    }
                            }
                            // The comparison node uses the whole-expression start and takes the
                            // predicate built so far as its left side.
                            var comparison = new Parser.TSQL.Base.TeradataBinaryExpression(RangeFrom(start));
                            comparison.SetOperatorKind(comparisonOperator);
                            comparison.Left = predicate;
                            // Without a quantifier, the right side is parsed at level 3. Chained
                            // comparisons therefore nest to the right: "a = b = c" gives a = (b =
                            // c). AND still ends the right side because it ranks below 3.
                            if (!IsCurrentToken(Parser.Teradata.TokenId.All) && !IsCurrentToken(Parser.Teradata.TokenId.Some) && !IsCurrentToken(Parser.Teradata.TokenId.Any))
                            {
                                Parser.Teradata.Ast.Expression right;
                                if (!ParseBinaryExpression(3, out right))
                                {
                                    return false;
                                }
                                comparison.Right = right;
                                predicate = comparison;
                                (predicate).EndOffset = (Token).EndOffset;
                            }
                            else
                            {
                                // ALL maps to All, while ANY and SOME both map to Some. "x > ANY
                                // (...)" and "x > SOME (...)" give the same node.
                                var quantifier = Parser.Teradata.QuantifiedComparisonType.Invalid;
                                switch (PeekTokenKind())
                                {
                                    case Parser.Teradata.TokenId.All:
                                        {
                                            Advance();
                                            quantifier = Parser.Teradata.QuantifiedComparisonType.All;
                                            break;
                                        }

                                    case Parser.Teradata.TokenId.Any:
                                    case Parser.Teradata.TokenId.Some:
                                        {
                                            Advance();
                                            quantifier = Parser.Teradata.QuantifiedComparisonType.Some;
                                            break;
                                        }

                                    default:
                                        {
                                            return false;
                                        }
                                }
                                // The quantified node keeps the tested value, the quantifier and
                                // the comparison operator. Its contents are either a subquery or a
                                // value list, and both require parentheses.
                                var quantified = new QuantifiedInExpression(RangeFrom(start));
                                quantified.TestExpression = predicate;
                                quantified.SetQuantifiedComparisonType(quantifier);
                                quantified.SetOperatorType(comparisonOperator);
                                if (!ExpectToken(Parser.Teradata.TokenId.OpenParen))
                                {
                                    return false;
                                }
                                if ((IsCurrentToken(Parser.Teradata.TokenId.Select) || IsCurrentToken(Parser.Teradata.TokenId.With) || IsCurrentToken(Parser.Teradata.TokenId.Sel)))
                                {
                                    SubqueryExpression subquery;
                                    if (!ParseSelectStatement(out subquery))
                                    {
                                        return false;
                                    }
                                    quantified.Subquery = subquery;
                                }
                                else
                                {
                                    // Same start-token test as the IN list, except that NOT is
                                    // also accepted here.
                                    switch (PeekTokenKind())
                                    {
                                        case Parser.Teradata.TokenId.Dot:
                                        case Parser.Teradata.TokenId.Identifier:
                                        case Parser.Teradata.TokenId.OpenParen:
                                        case Parser.Teradata.TokenId.QuotedIdentifier:
                                        case Parser.Teradata.TokenId.StringLiteral:
                                        case Parser.Teradata.TokenId.Addition:
                                        case Parser.Teradata.TokenId.IntegerLiteral:
                                        case Parser.Teradata.TokenId.Multiplication:
                                        case Parser.Teradata.TokenId.RealLiteral:
                                        case Parser.Teradata.TokenId.Subtraction:
                                        case Parser.Teradata.TokenId.Begin:
                                        case Parser.Teradata.TokenId.Case:
                                        case Parser.Teradata.TokenId.Date:
                                        case Parser.Teradata.TokenId.Default:
                                        case Parser.Teradata.TokenId.End:
                                        case Parser.Teradata.TokenId.Interval:
                                        case Parser.Teradata.TokenId.Not:
                                        case Parser.Teradata.TokenId.Null:
                                        case Parser.Teradata.TokenId.Period:
                                        case Parser.Teradata.TokenId.Prior:
                                        case Parser.Teradata.TokenId.Time:
                                        case Parser.Teradata.TokenId.Timestamp:
                                        case Parser.Teradata.TokenId.Exists:
                                        case Parser.Teradata.TokenId.Extract:
                                        case Parser.Teradata.TokenId.New:
                                            startsExpression = true;
                                            break;
                                        default:
                                            startsExpression = false;
                                            break;
                                    }
                                    if (((startsExpression || IsCurrentToken(Parser.Teradata.TokenId.LeftBrace)) || IsCurrentToken(Parser.Teradata.TokenId.OpenBracket)) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                                    {
                                        Parser.Teradata.Ast.Expression firstValue;
                                        // Quantified list values go through ParseOrExpression
                                        // rather than level 4, so each item is parsed with
                                        // ParseOrExpression's rules instead of stopping at
                                        // comparisons.
                                        if (!ParseOrExpression(out firstValue))
                                        {
                                            return false;
                                        }
                                        quantified.Values.Add(firstValue);
                                        while ((PeekTokenKind() == Parser.Teradata.TokenId.Comma))
                                        {
                                            Advance();
                                            Parser.Teradata.Ast.Expression nextValue;
                                            if (!ParseOrExpression(out nextValue))
                                            {
                                                return false;
                                            }
                                            quantified.Values.Add(nextValue);
                                        }
                                    }
                                    else
                                    {
                                        return false;
                                    }
                                }
                                if (!ExpectToken(Parser.Teradata.TokenId.CloseParen))
                                {
                                    return false;
                                }
                                predicate = quantified;
                                (predicate).EndOffset = (Token).EndOffset;
                            }
                        }
                        // The finished predicate or comparison replaces current, and the outer
                        // loop then looks for AND.
                        current = predicate;
                        break;
                    }

                case 1:
                    {
                        // The conjunction node is created before AND is consumed, with the
                        // expression so far as its left side.
                        var conjunction = new Parser.TSQL.Base.TeradataBinaryExpression(RangeFrom(start));
                        conjunction.SetOperatorKind(Parser.Teradata.OperatorType.And);
                        conjunction.Left = current;
                        if (!ExpectToken(Parser.Teradata.TokenId.And))
                        {
                            return false;
                        }
                        Parser.Teradata.Ast.Expression right;
                        // The right side is parsed at level 2, so it may start with NOT but cannot
                        // swallow another AND. "a AND b AND c" folds as (a AND b) AND c over two
                        // passes.
                        if (!ParseBinaryExpression(2, out right))
                        {
                            return false;
                        }
                        conjunction.Right = right;
                        current = conjunction;
                        (current).EndOffset = (Token).EndOffset;
                        break;
                    }
            }
            // After each fold, the end offset moves to the last consumed token, so the range grows
            // as operators are attached.
            current.EndOffset = (Token).EndOffset;
        }
        // The loop ended on a token it could not use at this level. That token is still unconsumed
        // and belongs to the caller.
        result = current;
        result.EndOffset = (Token).EndOffset;
        return true;
    }

    /// <summary>
    /// Level 1 accepts everything this method handles, including AND chains and leading NOT.
    /// </summary>
    private bool ParseAndExpression(out Parser.Teradata.Ast.Expression result)
    {
        return ParseBinaryExpression(1, out result);
    }

    /// <summary>
    /// Level 2 allows a leading NOT and comparisons, but stops before AND.
    /// </summary>
    private bool ParseNotExpression(out Parser.Teradata.Ast.Expression result)
    {
        return ParseBinaryExpression(2, out result);
    }

    /// <summary>
    /// Level 3 parses comparisons and predicates. A leading NOT is not accepted here, and AND ends
    /// the expression.
    /// </summary>
    private bool ParseComparisonExpression(out Parser.Teradata.Ast.Expression result)
    {
        return ParseBinaryExpression(3, out result);
    }

    /// <summary>
    /// Level 4 stops at comparisons, IS, the predicate words and AND.
    /// </summary>
    private bool ParseAdditiveExpression(out Parser.Teradata.Ast.Expression result)
    {
        return ParseBinaryExpression(4, out result);
    }

    /// <summary>
    /// Level 5 accepts only * and /, and stops at +, -, concatenation, MOD and the period
    /// operators.
    /// </summary>
    private bool ParseMultiplicativeExpression(out Parser.Teradata.Ast.Expression result)
    {
        return ParseBinaryExpression(5, out result);
    }

    /// <summary>
    /// Level 6 accepts only a +, - or PRIOR prefix on a primary, or a bare primary, because no
    /// binary operator ranks that high.
    /// </summary>
    private bool ParseUnaryExpression(out Parser.Teradata.Ast.Expression result)
    {
        return ParseBinaryExpression(6, out result);
    }

    /// <summary>
    /// Parses a function call of the form keyword ( field FROM source ) or keyword ( argument
    /// [LOCATOR] [data type] ) into an ExtractFunctionExpression. It returns false if the
    /// parentheses or either form do not match.
    /// </summary>
    private bool ParseExtractFunction(out ExtractFunctionExpression function)
    {
        // The node is assigned before any check, so a false return still hands the caller a partly
        // filled node.
        function = new ExtractFunctionExpression(LookAheadToken.TextRange);
        DataTypeNode2 dataType = null;
        // Consumes the current keyword. The fixed name comes from StringResolver, and its range is
        // that consumed token's range.
        Advance();
        var functionName = StringResolver.GetString(-322560807);
        function.Name = new QualifiedNameExpression((IdentifierNode)null, (IdentifierNode)null, (IdentifierNode)null, new IdentifierNode(functionName, Token.TextRange), Token.TextRange);
        if (!(ExpectToken(Parser.Teradata.TokenId.OpenParen)))
        {
            return false;
        }
        // When the table entry for the lookahead token's id is nonzero, only the six field tokens
        // below are accepted, followed by FROM and one source expression. "(MONTH FROM d)" sets
        // the field to Month and the single argument to d.
        if (GetParseTable66()[((int)(LookAheadToken).Id)] != 0)
        {
            switch (PeekTokenKind())
            {
                case Parser.Teradata.TokenId.Year:
                    {
                        Advance();
                        function.SetField(Parser.Teradata.ExtractField.Year);
                        break;
                    }

                case Parser.Teradata.TokenId.Month:
                    {
                        Advance();
                        function.SetField(Parser.Teradata.ExtractField.Month);
                        break;
                    }

                case Parser.Teradata.TokenId.Day:
                    {
                        Advance();
                        function.SetField(Parser.Teradata.ExtractField.Day);
                        break;
                    }

                case Parser.Teradata.TokenId.Hour:
                    {
                        Advance();
                        function.SetField(Parser.Teradata.ExtractField.Hour);
                        break;
                    }

                case Parser.Teradata.TokenId.Minute:
                    {
                        Advance();
                        function.SetField(Parser.Teradata.ExtractField.Minute);
                        break;
                    }

                case Parser.Teradata.TokenId.Second:
                    {
                        Advance();
                        function.SetField(Parser.Teradata.ExtractField.Second);
                        break;
                    }

                default:
                    {
                        return false;
                    }
            }
            // FROM is required between the field and the source. Without it the call returns
            // false.
            if (!(ExpectToken(Parser.Teradata.TokenId.From)))
            {
                return false;
            }
            Parser.Teradata.Ast.Expression source;
            if (!(ParseOrExpression(out source)))
            {
                return false;
            }
            // In the field form, Arguments holds exactly one expression: the source.
            function.Arguments.Add(source);
        }
        else if (((GetParseTable05()[((int)(LookAheadToken).Id)] != 0 || IsCurrentToken(Parser.Teradata.TokenId.LeftBrace)) || IsCurrentToken(Parser.Teradata.TokenId.OpenBracket) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart()))
        {
            // In the second form, the first expression becomes the only argument. An optional
            // LOCATOR and an optional data type may follow it.
            Parser.Teradata.Ast.Expression argument;
            if (!(ParseOrExpression(out argument)))
            {
                return false;
            }
            function.Arguments.Add(argument);
            if ((PeekTokenKind() == Parser.Teradata.TokenId.Locator))
            {
                Advance();
            }
            // A data type is read only when the next token can start one. A column attribute or
            // BETWEEN makes this check fail, so the parser moves on to the closing parenthesis.
            if ((GetParseTable28()[((int)(LookAheadToken).Id)] != 0 || ((IsCurrentToken(Parser.Teradata.TokenId.Format) || IsCurrentToken(Parser.Teradata.TokenId.Label) || IsPlainColumnName()) && (!IsColumnAttribute() && !IsCurrentToken(Parser.Teradata.TokenId.Between)))))
            {
                if (!(ParseDataType(out dataType)))
                {
                    return false;
                }
            }
        }
        else
        {
            return false;
        }
        // Both forms must end with ")". Any token left over, such as a second comma-separated
        // argument, fails here.
        if (!(ExpectToken(Parser.Teradata.TokenId.CloseParen)))
        {
            return false;
        }
        function.EndOffset = (Token).EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a fetch: the leading keyword, one optional modifier token, an optional FROM, the
    /// cursor name, and an optional INTO list of target names. The cursor name becomes Target, and
    /// the list goes into Items.
    /// </summary>
    private bool ParseFetchStatement(out AssignmentListStatement statement)
    {
        // The statement's range begins at the keyword that is consumed on the next line.
        statement = new AssignmentListStatement(LookAheadToken.TextRange);
        Advance();
        // A single optional token is consumed when its table entry is nonzero. At most one such
        // token is skipped.
        if (GetParseTable78()[((int)(LookAheadToken).Id)] != 0)
        {
            Advance();
        }
        if ((IsCurrentToken(Parser.Teradata.TokenId.From)))
        {
            Advance();
        }
        IdentifierNode target;
        // The cursor name is required. Both optional forms above can be absent, as in "FETCH c".
        if (!ParseObjectName(out target))
        {
            return false;
        }
        statement.Target = target;
        // INTO needs at least one name and then reads comma-separated names. "INTO a, b" adds a
        // and b to Items in order, while a trailing comma makes ParseObjectName fail.
        if (PeekTokenKind() == Parser.Teradata.TokenId.Into)
        {
            Advance();
            IdentifierNode firstItem;
            if (!ParseObjectName(out firstItem))
            {
                return false;
            }
            statement.Items.Add(firstItem);
            while (PeekTokenKind() == Parser.Teradata.TokenId.Comma)
            {
                Advance();
                IdentifierNode nextItem;
                if (!ParseObjectName(out nextItem))
                {
                    return false;
                }
                statement.Items.Add(nextItem);
            }
        }
        statement.EndOffset = (Token).EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an option written as "name", "name = value" or "name(args)". The name goes into
    /// Target, and any values go into Arguments in source order.
    /// </summary>
    private bool ParseNamedArguments(out ExpressionListNode2 node)
    {
        node = new ExpressionListNode2(LookAheadToken.TextRange);
        IdentifierNode target;
        if (!(ParseObjectName(out target)))
        {
            return false;
        }
        node.Target = target;
        // With neither "=" nor "(" after the name, the node keeps only its Target, and Arguments
        // stays empty.
        if (((PeekTokenKind() == Parser.Teradata.TokenId.OpenParen || PeekTokenKind() == Parser.Teradata.TokenId.Equality)))
        {

            switch (PeekTokenKind())
            {
                case Parser.Teradata.TokenId.Equality:
                    {
                        // The "=" form takes exactly one value. "opt = 5" gives Target opt and
                        // Arguments [5].
                        Advance();
                        Parser.Teradata.Ast.Expression value;
                        if (!(ParseOrExpression(out value)))
                        {
                            return false;
                        }
                        node.Arguments.Add(value);
                        break;
                    }

                case Parser.Teradata.TokenId.OpenParen:
                    {
                        // The parenthesized form allows an empty list. "opt()" leaves Arguments
                        // empty, and "opt(a, b)" adds a and b.
                        Advance();
                        if (GetParseTable05()[((int)(LookAheadToken).Id)] != 0 || IsCurrentToken(Parser.Teradata.TokenId.LeftBrace) || IsCurrentToken(Parser.Teradata.TokenId.OpenBracket) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                        {
                            Parser.Teradata.Ast.Expression firstArgument;
                            if (!(ParseOrExpression(out firstArgument)))
                            {
                                return false;
                            }
                            node.Arguments.Add(firstArgument);
                            while ((PeekTokenKind() == Parser.Teradata.TokenId.Comma))
                            {
                                Advance();
                                Parser.Teradata.Ast.Expression nextArgument;
                                if (!(ParseOrExpression(out nextArgument)))
                                {
                                    return false;
                                }
                                node.Arguments.Add(nextArgument);
                            }
                        }
                        // The closing parenthesis is required even for an empty list.
                        if (!(ExpectToken(Parser.Teradata.TokenId.CloseParen)))
                        {
                            return false;
                        }
                        break;
                    }

                default:
                    {
                        return false;
                    }
            }

        }
        // The end offset is set for all three forms, including a bare name.
        node.EndOffset = (Token).EndOffset;
        return true;
    }
}
