/*
 * Parses T-SQL expressions with a precedence-climbing recursive descent, and reads bulk-insert
 * options, external file options and external resource pool parameters into syntax-tree nodes.
 * ParseExpression reads a prefix NOT, a unary sign or a primary operand, then folds binary
 * operators into the tree while their level is at least the caller's minimum. It calls itself with
 * a higher minimum for right operands, which gives each operator its binding strength. The seven
 * wrapper methods fix the minimum level for callers. Every method reads the next token with
 * GetLookAheadTokenKind, consumes it with Advance or TryConsumeToken, and returns false at the
 * first token that does not fit.
 */
using Parser.TSQL.Base;
using System.Linq;
using System.Text;
internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Levels are 1 for AND, 2 for the prefix NOT, 3 for BETWEEN/IN/LIKE and infix NOT, 4 for
    /// comparisons, 5 for additive and bitwise operators, 6 for * / %, and 7 for unary signs;
    /// operators below minPrecedence are left for the caller. Example: with minimum 5 on "a + b =
    /// c", the + is folded into a+b, then = (level 4) stops the loop and a+b is returned with =
    /// still ahead.
    /// </summary>
    bool ParseExpression(int minPrecedence, out SqlExpression result)
    {
        // result is assigned only at the very end, so every false return leaves it null; tokens
        // consumed before a failure are not restored by this method.
        result = null;
        TokenId token;
        bool startsOperand;
        SqlExpression current;
        // Every node built at this level, including binary nodes whose left side was read earlier,
        // starts at this offset, so a node's range covers its whole left operand and any leading
        // NOT or sign.
        int start = LookAheadToken.StartOffset;
        // A leading NOT is treated as a prefix only when the caller allows levels AND or NOT; at
        // level 3 and above, NOT is not taken here and the token goes on to the unary check and
        // then to ParsePrimaryExpression.
        if (minPrecedence <= 2 && GetLookAheadTokenKind() == TokenId.Not)
        {
            Advance();
            SqlExpression negated;
            // The negated operand is read at level 3, so NOT binds tighter than AND but looser
            // than comparisons and predicates: "NOT a = b AND c" gives (NOT (a = b)) AND c,
            // because the loop below picks up the AND after the wrapper is built.
            if (!ParseExpression(3, out negated))
            {
                return false;
            }
            // The prefix NOT is stored as a WrapperNode10 with the operand in Inner5.
            current = new WrapperNode10(RangeFrom(start))
            {
                Inner5 = negated
            };
        }
        else
        {
            token = GetLookAheadTokenKind();
            // A +, - or ~ in front of an operand becomes a unary node; the binary loop below then
            // treats it as an ordinary left operand, so "-a * b" yields (-a) * b.
            if (minPrecedence <= 7 && (token == TokenId.Addition || token == TokenId.BitwiseNot || token == TokenId.Subtraction))
            {
                UnaryOperatorType unaryOperator = UnaryOperatorType.Invalid;
                switch (token)
                {
                    case TokenId.Addition:
                        Advance();
                        unaryOperator = UnaryOperatorType.Positive;
                        break;
                    case TokenId.Subtraction:
                        Advance();
                        unaryOperator = UnaryOperatorType.Negative;
                        break;
                    case TokenId.BitwiseNot:
                        Advance();
                        unaryOperator = UnaryOperatorType.BitwiseNot;
                        break;
                    default:
                        return false;
                }
                SqlExpression operand;
                token = GetLookAheadTokenKind();
                // Stacked signs such as "- -5" recurse at level 7. At that level no binary
                // operator qualifies, so the inner call returns right after its own sign and
                // operand.
                if (token == TokenId.Addition || token == TokenId.BitwiseNot || token == TokenId.Subtraction)
                {
                    if (!ParseExpression(7, out operand))
                    {
                        return false;
                    }
                }
                else
                {
                    // Without another sign, the next token must start an operand: a literal,
                    // variable, dot, brace or parenthesis, *, CASE, NULL or a user/timestamp
                    // keyword, or anything one of the lookahead predicates below accepts.
                    switch (token)
                    {
                        case TokenId.Dot:
                        case TokenId.HexIntegerLiteral:
                        case TokenId.LocalVar:
                        case TokenId.MoneyLiteral:
                        case TokenId.OpenBrace:
                        case TokenId.OpenParen:
                        case TokenId.StringLiteral:
                        case TokenId.TempVar:
                        case TokenId.IntegerLiteral:
                        case TokenId.Multiplication:
                        case TokenId.RealLiteral:
                        case TokenId.Case:
                        case TokenId.Current_Timestamp:
                        case TokenId.Current_User:
                        case TokenId.Null:
                        case TokenId.Session_User:
                        case TokenId.System_User:
                        case TokenId.User:
                            startsOperand = true;
                            break;
                        default:
                            startsOperand = false;
                            break;
                    }
                    // If neither the token list nor any predicate matches, the sign has no operand
                    // and parsing fails before ParsePrimaryExpression is called.
                    if (!(startsOperand || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall()))
                    {
                        return false;
                    }
                    if (!ParseOperand(out operand))
                    {
                        return false;
                    }
                }
                UnaryExpression3 unary = new UnaryExpression3(RangeFrom(start))
                {
                    Operand = operand
                };
                // The operator kind is set through SetOperatorType after construction, not in the
                // initializer.
                unary.SetOperatorType(unaryOperator);
                current = unary;
            }
            else if (!ParseOperand(out current))
            {
                return false;
            }
        }
        // The first operand ends at the end offset of Token, which is read after the operand's
        // last part has been consumed; later steps keep moving this end forward.
        current.EndOffset = Token.EndOffset;
        // Each pass reads the level of the next token, folds one operator (or one comparison
        // chain) into current, and repeats. Because right operands are read at a higher minimum,
        // equal-level operators group to the left: "a - b - c" becomes (a - b) - c.
        while (true)
        {
            int precedence;
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Division:
                case TokenId.Multiplication:
                case TokenId.PercentageSign:
                    precedence = 6;
                    break;
                case TokenId.Addition:
                case TokenId.BitwiseAnd:
                case TokenId.BitwiseOr:
                case TokenId.BitwiseXor:
                case TokenId.Subtraction:
                    precedence = 5;
                    break;
                // *= and =* are ranked as comparisons at level 4 and become the old-style
                // outer-join operators below.
                case TokenId.AssignmentMultiplication:
                case TokenId.Equality:
                case TokenId.GreaterThan:
                case TokenId.GreaterThanOrEqual:
                case TokenId.Inequality:
                case TokenId.LessThan:
                case TokenId.LessThanOrEqual:
                case TokenId.MultiplicationAssignment:
                case TokenId.NotGreaterThan:
                case TokenId.NotLessThan:
                    precedence = 4;
                    break;
                // Infix NOT shares level 3 with BETWEEN, IN and LIKE, because it can only
                // introduce NOT BETWEEN, NOT IN or NOT LIKE.
                case TokenId.Between:
                case TokenId.In:
                case TokenId.Is:
                case TokenId.Like:
                case TokenId.Not:
                    precedence = 3;
                    break;
                case TokenId.And:
                    precedence = 1;
                    break;
                // Every token not listed here, closing parentheses and commas included, gets level
                // 0 and ends the expression.
                default:
                    precedence = 0;
                    break;
            }
            // Stops on a non-operator or on an operator weaker than the caller's minimum. The
            // unconsumed operator is left for an outer call, which is how "a * b + c" at minimum 6
            // returns a * b.
            if (precedence == 0 || precedence < minPrecedence)
            {
                break;
            }
            switch (precedence)
            {
                case 6:
                    {
                        OperatorType multiplicativeOperator;
                        // The outer switch already matched one of these three tokens, so this
                        // switch only maps the token to its operator kind and consumes it.
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Multiplication:
                                Advance();
                                multiplicativeOperator = OperatorType.Multiplication;
                                break;
                            case TokenId.Division:
                                Advance();
                                multiplicativeOperator = OperatorType.Division;
                                break;
                            case TokenId.PercentageSign:
                                Advance();
                                multiplicativeOperator = OperatorType.Modulo;
                                break;
                            default:
                                return false;
                        }
                        BinaryExpression2 product = new BinaryExpression2(RangeFrom(start));
                        product.SetOperatorType(multiplicativeOperator);
                        product.Left = current;
                        SqlExpression right;
                        // The right side is read at level 7, only a unary or primary operand, so
                        // "a * b * c" folds as (a * b) * c and a following + is left for this
                        // loop.
                        if (!ParseExpression(7, out right))
                        {
                            return false;
                        }
                        product.Right = right;
                        product.EndOffset = Token.EndOffset;
                        current = product;
                        break;
                    }
                case 5:
                    {
                        OperatorType additiveOperator;
                        // Bitwise &, | and ^ share the level of + and -, so "a + b & c" groups as
                        // (a + b) & c.
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Addition:
                                Advance();
                                additiveOperator = OperatorType.Addition;
                                break;
                            case TokenId.Subtraction:
                                Advance();
                                additiveOperator = OperatorType.Subtraction;
                                break;
                            case TokenId.BitwiseAnd:
                                Advance();
                                additiveOperator = OperatorType.BitwiseAnd;
                                break;
                            case TokenId.BitwiseOr:
                                Advance();
                                additiveOperator = OperatorType.BitwiseOr;
                                break;
                            case TokenId.BitwiseXor:
                                Advance();
                                additiveOperator = OperatorType.BitwiseXor;
                                break;
                            default:
                                return false;
                        }
                        BinaryExpression2 sum = new BinaryExpression2(RangeFrom(start));
                        sum.SetOperatorType(additiveOperator);
                        sum.Left = current;
                        SqlExpression right;
                        // The right side is read at level 6, so multiplication binds first: "a + b
                        // * c" becomes a + (b * c), while a second + is left for this loop and
                        // groups to the left.
                        if (!ParseExpression(6, out right))
                        {
                            return false;
                        }
                        sum.Right = right;
                        sum.EndOffset = Token.EndOffset;
                        current = sum;
                        break;
                    }
                case 4:
                    {
                        // comparisonLeft carries the tree built so far in the chain; each pass
                        // makes it the left side of the next comparison.
                        SqlExpression comparisonLeft = current;
                        bool moreComparisons = true;
                        // The loop repeats while another comparison operator follows, so "a = b <
                        // c" nests each earlier comparison as the left side of the next one.
                        while (moreComparisons)
                        {
                            OperatorType comparisonOperator;
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.Equality:
                                    Advance();
                                    comparisonOperator = OperatorType.Equality;
                                    break;
                                case TokenId.GreaterThan:
                                    Advance();
                                    comparisonOperator = OperatorType.GreaterThan;
                                    break;
                                case TokenId.LessThan:
                                    Advance();
                                    comparisonOperator = OperatorType.LessThan;
                                    break;
                                case TokenId.GreaterThanOrEqual:
                                    Advance();
                                    comparisonOperator = OperatorType.GreaterThanOrEqual;
                                    break;
                                case TokenId.LessThanOrEqual:
                                    Advance();
                                    comparisonOperator = OperatorType.LessThanOrEqual;
                                    break;
                                case TokenId.Inequality:
                                    Advance();
                                    comparisonOperator = OperatorType.Inequality;
                                    break;
                                case TokenId.NotGreaterThan:
                                    Advance();
                                    comparisonOperator = OperatorType.NotGreaterThan;
                                    break;
                                case TokenId.NotLessThan:
                                    Advance();
                                    comparisonOperator = OperatorType.NotLessThan;
                                    break;
                                // *= and =* map to the old-style left and right outer-join
                                // operators, not to assignments.
                                case TokenId.MultiplicationAssignment:
                                    Advance();
                                    comparisonOperator = OperatorType.OldStyleLeftJoin;
                                    break;
                                case TokenId.AssignmentMultiplication:
                                    Advance();
                                    comparisonOperator = OperatorType.OldStyleRightJoin;
                                    break;
                                default:
                                    return false;
                            }
                            BinaryExpression2 comparison = new BinaryExpression2(RangeFrom(start));
                            comparison.SetOperatorType(comparisonOperator);
                            comparison.Left = comparisonLeft;
                            // The token after the operator decides the form of the right side: an
                            // ordinary expression, or ALL/ANY/SOME with a subquery.
                            token = GetLookAheadTokenKind();
                            switch (token)
                            {
                                case TokenId.Dot:
                                case TokenId.HexIntegerLiteral:
                                case TokenId.LocalVar:
                                case TokenId.MoneyLiteral:
                                case TokenId.OpenBrace:
                                case TokenId.OpenParen:
                                case TokenId.StringLiteral:
                                case TokenId.TempVar:
                                case TokenId.Addition:
                                case TokenId.BitwiseNot:
                                case TokenId.IntegerLiteral:
                                case TokenId.Multiplication:
                                case TokenId.RealLiteral:
                                case TokenId.Subtraction:
                                case TokenId.Case:
                                case TokenId.Current_Timestamp:
                                case TokenId.Current_User:
                                case TokenId.Null:
                                case TokenId.Session_User:
                                case TokenId.System_User:
                                case TokenId.User:
                                    startsOperand = true;
                                    break;
                                default:
                                    startsOperand = false;
                                    break;
                            }
                            // The right side is read at level 5, so it takes in arithmetic, and
                            // comparison operators that follow are left for the chain loop.
                            if (startsOperand || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                            {
                                SqlExpression right;
                                if (!ParseExpression(5, out right))
                                {
                                    return false;
                                }
                                comparison.Right = right;
                            }
                            else
                            {
                                // When no operand can start here, the only accepted form is a
                                // quantifier; any other token fails.
                                token = GetLookAheadTokenKind();
                                if (token != TokenId.All && token != TokenId.Any && token != TokenId.Some)
                                {
                                    return false;
                                }
                                Advance();
                                // ANY and SOME both map to the Some comparison type; only ALL
                                // gives All.
                                QuantifiedComparisonType quantifier = token == TokenId.All ? QuantifiedComparisonType.All : QuantifiedComparisonType.Some;
                                // The quantified node holds the same left operand as the
                                // comparison, and becomes the comparison's right side once its
                                // subquery is read.
                                QuantifiedComparison quantified = new QuantifiedComparison(RangeFrom(start))
                                {
                                    Operand = comparisonLeft
                                };
                                quantified.SetComparisonType(quantifier);
                                // The quantifier must be followed by a parenthesised query.
                                // ParseQueryTail reads the query after the opening parenthesis,
                                // and the closing parenthesis is required afterwards.
                                if (!TryConsumeToken(TokenId.OpenParen))
                                {
                                    return false;
                                }
                                QueryExpressionNode subquery;
                                if (!ParseQueryTail(out subquery))
                                {
                                    return false;
                                }
                                quantified.Subquery = subquery;
                                if (!TryConsumeToken(TokenId.CloseParen))
                                {
                                    return false;
                                }
                                comparison.Right = quantified;
                            }
                            // The finished comparison becomes the new left side and is extended to
                            // the last consumed token before the loop checks for another
                            // comparison operator.
                            comparisonLeft = comparison;
                            comparisonLeft.EndOffset = Token.EndOffset;
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.AssignmentMultiplication:
                                case TokenId.Equality:
                                case TokenId.GreaterThan:
                                case TokenId.GreaterThanOrEqual:
                                case TokenId.Inequality:
                                case TokenId.LessThan:
                                case TokenId.LessThanOrEqual:
                                case TokenId.MultiplicationAssignment:
                                case TokenId.NotGreaterThan:
                                case TokenId.NotLessThan:
                                    moreComparisons = true;
                                    break;
                                default:
                                    moreComparisons = false;
                                    break;
                            }
                        }
                        current = comparisonLeft;
                        break;
                    }
                case 3:
                    {
                        // A single pass handles one BETWEEN, LIKE or IN predicate, optionally
                        // preceded by NOT, whose left side is everything folded so far.
                        SqlExpression predicateLeft = current;
                        bool negated = false;
                        // The NOT is consumed before the keyword is known, so a NOT not followed
                        // by BETWEEN, LIKE or IN fails in the switch below.
                        if (GetLookAheadTokenKind() == TokenId.Not)
                        {
                            Advance();
                            negated = true;
                        }
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Between:
                                {
                                    Advance();
                                    SqlExpression lowerBound;
                                    // Both bounds are read at level 4, which excludes AND (level
                                    // 1). The AND inside BETWEEN is therefore taken as part of the
                                    // syntax: "x BETWEEN 1 AND 5 AND y" gives (x BETWEEN 1 AND 5)
                                    // AND y when the caller allows AND.
                                    if (!ParseExpression(4, out lowerBound))
                                    {
                                        return false;
                                    }
                                    if (!TryConsumeToken(TokenId.And))
                                    {
                                        return false;
                                    }
                                    SqlExpression upperBound;
                                    if (!ParseExpression(4, out upperBound))
                                    {
                                        return false;
                                    }
                                    // BETWEEN is stored in a TernaryExpression: the tested value
                                    // in Condition, the lower bound in ThenBranch and the upper
                                    // bound in ElseBranch, with the NOT flag set afterwards.
                                    TernaryExpression between = new TernaryExpression(RangeFrom(start))
                                    {
                                        Condition = predicateLeft,
                                        ThenBranch = lowerBound,
                                        ElseBranch = upperBound
                                    };
                                    between.SetNegated(negated);
                                    predicateLeft = between;
                                    break;
                                }
                            case TokenId.Like:
                                {
                                    Advance();
                                    SqlExpression pattern;
                                    // The pattern is read at level 2, so it may contain
                                    // comparisons, arithmetic and further predicates but not AND;
                                    // "a LIKE b + '%'" takes b + '%' as the pattern.
                                    if (!ParseExpression(2, out pattern))
                                    {
                                        return false;
                                    }
                                    QuotedStringLiteral escape = null;
                                    // ESCAPE is optional and accepts only a string literal; escape
                                    // stays null when it is absent.
                                    if (GetLookAheadTokenKind() == TokenId.Escape)
                                    {
                                        Advance();
                                        if (!ParseStringLiteral(out escape))
                                        {
                                            return false;
                                        }
                                    }
                                    // LIKE is stored in a BinaryPredicateNode, with the tested
                                    // value on the left and the pattern on the right.
                                    BinaryPredicateNode like = new BinaryPredicateNode(RangeFrom(start))
                                    {
                                        LeftOperand = predicateLeft,
                                        RightOperand = pattern
                                    };
                                    like.SetIsNegated(negated);
                                    like.Escape = escape;
                                    predicateLeft = like;
                                    break;
                                }
                            case TokenId.In:
                                {
                                    Advance();
                                    // IN always needs an opening parenthesis, whether a subquery
                                    // or a value list follows.
                                    if (!TryConsumeToken(TokenId.OpenParen))
                                    {
                                        return false;
                                    }
                                    // The IN node's end is first set just past the opening
                                    // parenthesis; the loop moves it past the closing parenthesis
                                    // once the step is done.
                                    NegatableConditionNode inList = new NegatableConditionNode(RangeFrom(start))
                                    {
                                        Left = predicateLeft
                                    };
                                    inList.SetNegated(negated);
                                    inList.EndOffset = Token.EndOffset;
                                    // A SELECT or a token AheadIsPairStart accepts makes the
                                    // contents a subquery, stored in Operator. Otherwise they are
                                    // a value list, stored in Operands.
                                    if (AheadIsTokenSequence(TokenId.Select) || AheadIsPairStart())
                                    {
                                        QueryExpressionNode subquery;
                                        if (!ParseQueryTail(out subquery))
                                        {
                                            return false;
                                        }
                                        inList.Operator = subquery;
                                    }
                                    else
                                    {
                                        switch (GetLookAheadTokenKind())
                                        {
                                            case TokenId.Dot:
                                            case TokenId.HexIntegerLiteral:
                                            case TokenId.LocalVar:
                                            case TokenId.MoneyLiteral:
                                            case TokenId.OpenBrace:
                                            case TokenId.OpenParen:
                                            case TokenId.StringLiteral:
                                            case TokenId.TempVar:
                                            case TokenId.Addition:
                                            case TokenId.BitwiseNot:
                                            case TokenId.IntegerLiteral:
                                            case TokenId.Multiplication:
                                            case TokenId.RealLiteral:
                                            case TokenId.Subtraction:
                                            case TokenId.Case:
                                            case TokenId.Current_Timestamp:
                                            case TokenId.Current_User:
                                            case TokenId.Null:
                                            case TokenId.Session_User:
                                            case TokenId.System_User:
                                            case TokenId.User:
                                                startsOperand = true;
                                                break;
                                            default:
                                                startsOperand = false;
                                                break;
                                        }
                                        // Only the first list item is checked with the
                                        // operand-start test; items after a comma go straight to
                                        // ParseScalarExpression.
                                        if (!(startsOperand || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall()))
                                        {
                                            return false;
                                        }
                                        SqlExpression item;
                                        if (!ParseScalarExpression(out item))
                                        {
                                            return false;
                                        }
                                        inList.Operands.Add(item);
                                        // Items are separated by commas, so a list needs at least
                                        // one value; a trailing comma fails because another item
                                        // must follow.
                                        while (GetLookAheadTokenKind() == TokenId.Comma)
                                        {
                                            Advance();
                                            SqlExpression nextItem;
                                            if (!ParseScalarExpression(out nextItem))
                                            {
                                                return false;
                                            }
                                            inList.Operands.Add(nextItem);
                                        }
                                    }
                                    // The closing parenthesis is required for both the subquery
                                    // and the list forms.
                                    if (!TryConsumeToken(TokenId.CloseParen))
                                    {
                                        return false;
                                    }
                                    predicateLeft = inList;
                                    break;
                                }
                            case TokenId.Is:
                                {
                                    // IS [NOT] NULL: the tested value in Operand and NOT as the
                                    // negated flag of a NotExpression2 (as AstConverter reads it).
                                    Advance();
                                    NotExpression2 isNull = new NotExpression2(RangeFrom(start))
                                    {
                                        Operand = predicateLeft
                                    };
                                    isNull.SetNegated(TryConsumeToken(TokenId.Not));
                                    if (!TryConsumeToken(TokenId.Null))
                                    {
                                        return false;
                                    }
                                    predicateLeft = isNull;
                                    break;
                                }
                            default:
                                return false;
                        }
                        current = predicateLeft;
                        break;
                    }
                case 1:
                    {
                        // The conjunction node is created before AND is consumed, so its range
                        // starts at the left operand.
                        BinaryExpression2 conjunction = new BinaryExpression2(RangeFrom(start));
                        conjunction.SetOperatorType(OperatorType.And);
                        conjunction.Left = current;
                        if (!TryConsumeToken(TokenId.And))
                        {
                            return false;
                        }
                        SqlExpression right;
                        // The right side is read at level 2, which excludes AND, so "a AND b AND
                        // c" folds left as (a AND b) AND c, while a prefix NOT on the right, as in
                        // "a AND NOT b", is still accepted.
                        if (!ParseExpression(2, out right))
                        {
                            return false;
                        }
                        conjunction.Right = right;
                        conjunction.EndOffset = Token.EndOffset;
                        current = conjunction;
                        break;
                    }
            }
            // After every fold, the node built so far is stretched to the last consumed token
            // before the next operator is examined.
            current.EndOffset = Token.EndOffset;
        }
        result = current;
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads a whole expression, with AND included.
    /// </summary>
    bool ParseFullExpression(out SqlExpression expression)
    {
        return ParseExpression(1, out expression);
    }
    /// <summary>
    /// Reads from the NOT level down, so a leading NOT is accepted but AND is left to the caller.
    /// </summary>
    bool ParseNotLevelExpression(out SqlExpression expression)
    {
        return ParseExpression(2, out expression);
    }
    /// <summary>
    /// Reads predicates and everything tighter; a leading NOT is not taken as a prefix at this
    /// level.
    /// </summary>
    bool ParsePredicateExpression(out SqlExpression expression)
    {
        return ParseExpression(3, out expression);
    }
    /// <summary>
    /// Reads comparisons and arithmetic, leaving BETWEEN, IN, LIKE, NOT and AND to the caller.
    /// </summary>
    bool ParseComparisonExpression(out SqlExpression expression)
    {
        return ParseExpression(4, out expression);
    }
    /// <summary>
    /// Reads products, stopping at +, -, bitwise operators and anything weaker.
    /// </summary>
    bool ParseMultiplicativeExpression2(out SqlExpression expression)
    {
        return ParseExpression(6, out expression);
    }
    /// <summary>
    /// Reads one operand with optional unary signs; no binary operator is consumed at this level.
    /// </summary>
    bool ParseUnaryExpression(out SqlExpression expression)
    {
        return ParseExpression(7, out expression);
    }
    /// <summary>
    /// Reads one bulk-insert option in the form keyword = value. Each keyword writes its value into
    /// a different member of ColumnDefinitionNode6, so exactly one member is set per call.
    /// </summary>
    bool ParseBulkInsertOption(out ColumnDefinitionNode6 option)
    {
        // The node is created from the keyword's range before anything is consumed, so option is
        // non-null even when the method returns false.
        option = new ColumnDefinitionNode6(LookAheadToken.TextRange);
        Parser.TSQL.Base.TokenId kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case Parser.TSQL.Base.TokenId.Field_Terminator:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral fieldTerminator;
                    if (!ParseStringLiteral(out fieldTerminator))
                    {
                        return false;
                    }
                    option.Default = fieldTerminator;
                    break;
                }
            case Parser.TSQL.Base.TokenId.String_Delimiter:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral stringDelimiter;
                    if (!ParseStringLiteral(out stringDelimiter))
                    {
                        return false;
                    }
                    option.Name = stringDelimiter;
                    break;
                }
            // FIRST_ROW is read with ParseKeyword into a NumericLiteral and stored in DataType.
            case Parser.TSQL.Base.TokenId.First_Row:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    NumericLiteral firstRow;
                    if (!ParseKeyword(out firstRow))
                    {
                        return false;
                    }
                    option.DataType = firstRow;
                    break;
                }
            case Parser.TSQL.Base.TokenId.Date_Format:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral dateFormat;
                    if (!ParseStringLiteral(out dateFormat))
                    {
                        return false;
                    }
                    option.Scale = dateFormat;
                    break;
                }
            // USE_TYPE_DEFAULT is read with ParseBooleanLiteral and stored in Collation.
            case Parser.TSQL.Base.TokenId.Use_Type_Default:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    GenericNode useTypeDefault;
                    if (!ParseBooleanLiteral(out useTypeDefault))
                    {
                        return false;
                    }
                    option.Collation = useTypeDefault;
                    break;
                }
            case Parser.TSQL.Base.TokenId.Encoding:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral encoding;
                    if (!ParseStringLiteral(out encoding))
                    {
                        return false;
                    }
                    option.Length = encoding;
                    break;
                }
            case Parser.TSQL.Base.TokenId.Parser_Version:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral parserVersion;
                    if (!ParseStringLiteral(out parserVersion))
                    {
                        return false;
                    }
                    option.Comment = parserVersion;
                    break;
                }
            // An unknown keyword fails without consuming it.
            default:
                {
                    return false;
                }

        }
        // The node ends at the value just consumed; the start set from the keyword stays
        // unchanged.
        option.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads a comma-separated list of external file options into ItemListNode8 and requires a
    /// closing parenthesis at the end.
    /// </summary>
    bool ParseExternalFileOptions(out ItemListNode8 options)
    {
        options = new ItemListNode8(LookAheadToken.TextRange);
        // The lookahead token is consumed without checking its kind, so the caller must stand on
        // the token that opens the list; the list's range starts at that token.
        Advance();
        ExternalFileOption first;
        // At least one option is required; the list fails before anything is added if the first
        // option does not parse.
        if (!ParseExternalFileOption(out first))
        {
            return false;
        }
        options.Items.Add(first);
        // Each comma must be followed by another valid option, so a trailing comma before the
        // parenthesis fails.
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            ExternalFileOption next;
            if (!ParseExternalFileOption(out next))
            {
                return false;
            }
            options.Items.Add(next);
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        options.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one external file option in the form keyword = value into ExternalFileOption, with
    /// each keyword writing a different member.
    /// </summary>
    bool ParseExternalFileOption(out ExternalFileOption option)
    {
        // As in the bulk-insert parser, the node starts at the keyword and is handed back even on
        // failure.
        option = new ExternalFileOption(LookAheadToken.TextRange);
        Parser.TSQL.Base.TokenId kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case Parser.TSQL.Base.TokenId.Content:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral content;
                    if (!ParseStringLiteral(out content))
                    {
                        return false;
                    }
                    option.Value = content;
                    break;
                }
            case Parser.TSQL.Base.TokenId.File_Name:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral fileName;
                    if (!ParseStringLiteral(out fileName))
                    {
                        return false;
                    }
                    option.Condition = fileName;
                    break;
                }
            // PLATFORM takes an identifier read by ParseIdentifier2, not a string, and stores it
            // in Target.
            case Parser.TSQL.Base.TokenId.Platform:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SimpleName platform;
                    if (!ParseIdentifier2(out platform))
                    {
                        return false;
                    }
                    option.Target = platform;
                    break;
                }
            case Parser.TSQL.Base.TokenId.Parameters:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral parameters;
                    if (!ParseStringLiteral(out parameters))
                    {
                        return false;
                    }
                    option.Fallback = parameters;
                    break;
                }
            case Parser.TSQL.Base.TokenId.Environment_Variables:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral environmentVariables;
                    if (!ParseStringLiteral(out environmentVariables))
                    {
                        return false;
                    }
                    option.Alias = environmentVariables;
                    break;
                }
            // Any other keyword fails without being consumed.
            default:
                {
                    return false;
                }

        }
        option.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one external resource pool limit in the form keyword = expression. The item type
    /// records which keyword was seen, and the value goes to First, Second or Third to match.
    /// </summary>
    bool ParseResourcePoolParameter(out ResourcePoolItemNode2 parameter)
    {
        // The node spans from the keyword to the end of its value once parsing succeeds.
        parameter = new ResourcePoolItemNode2(LookAheadToken.TextRange);
        Parser.TSQL.Base.TokenId kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case Parser.TSQL.Base.TokenId.Max_Cpu_Percent:
                {
                    Advance();
                    // The item type is set before the equals sign is checked, so a node returned
                    // on failure still records the keyword.
                    parameter.SetItemType(Parser.TSQL.Base.ExternalResourcePoolItemType.MaxCpuPercent);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SqlExpression maxCpuPercent;
                    // The limit value is read as an expression by ParseOrExpression, not as a
                    // literal.
                    if (!ParseOrExpression(out maxCpuPercent))
                    {
                        return false;
                    }
                    parameter.First = maxCpuPercent;
                    break;
                }
            case Parser.TSQL.Base.TokenId.Max_Memory_Percent:
                {
                    Advance();
                    parameter.SetItemType(Parser.TSQL.Base.ExternalResourcePoolItemType.MaxMemoryPercent);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SqlExpression maxMemoryPercent;
                    if (!ParseOrExpression(out maxMemoryPercent))
                    {
                        return false;
                    }
                    parameter.Second = maxMemoryPercent;
                    break;
                }
            case Parser.TSQL.Base.TokenId.Max_Processes:
                {
                    Advance();
                    parameter.SetItemType(Parser.TSQL.Base.ExternalResourcePoolItemType.MaxProcesses);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SqlExpression maxProcesses;
                    if (!ParseOrExpression(out maxProcesses))
                    {
                        return false;
                    }
                    parameter.Third = maxProcesses;
                    break;
                }
            // A token outside the three limit keywords fails without being consumed, and the
            // returned node keeps no item type from this method.
            default:
                {
                    return false;
                }

        }
        // The parameter ends at the last token of its value expression.
        parameter.EndOffset = Token.EndOffset;
        return true;
    }
}
