/*
 * Parses T-SQL expressions by precedence climbing, and reads single KEYWORD = value options for
 * external file formats, external scripts and external resource pools. One recursive method takes
 * a minimum level. It reads a leading NOT, a sign or a primary operand, then keeps folding binary
 * operators whose level is at least that minimum, and parses each right side with a higher minimum
 * so that grouping comes out right. The seven wrapper methods differ only in the level they start
 * from. The option parsers each build one node per option, and the list parser gathers
 * comma-separated file options up to ')'. Every method reads the same token stream through
 * lookahead, Advance and Token, returns false at the first mismatch and leaves any node it has
 * started only partly filled. Each sets EndOffset from the last consumed token.
 */
#nullable disable

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    // Precedence levels: 7 unary, 6 multiplicative, 5 additive, 4 comparison,
    // 3 BETWEEN / LIKE / IN, 2 NOT, 1 AND
    private bool ParseExpressionWithPrecedence(int minPrecedence, out SqlExpression expression)
    {
        // The out value stays null on every false return, because it is assigned only after the
        // operator loop finishes.
        expression = null;
        SqlExpression left;
        // Every node built in this call uses RangeFrom(start), so each folded node spans from the
        // first token of its leftmost operand; in "a + b * c" the sum starts at a, while the
        // product is built in a nested call and starts at b.
        int start = LookAheadToken.StartOffset;

        // A leading NOT is taken only at levels 1 and 2, that is, for a whole expression or for
        // the right side of AND.
        if (minPrecedence <= 2 && GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Not)
        {
            Advance();
            // The operand is read at level 3, so NOT covers comparisons and BETWEEN/LIKE/IN but
            // stops at AND: "NOT a = 1 AND b = 2" gives (NOT (a = 1)) AND (b = 2), with the AND
            // folded by the loop below.
            if (!ParseExpressionWithPrecedence(3, out SqlExpression negatedOperand)) return false;
            left = new WrapperNode10(RangeFrom(start)) { Inner5 = negatedOperand };
        }
        else if (minPrecedence <= 7 && IsUnaryOperatorToken(GetLookAheadTokenKind()))
        {
            Parser.TSQL.Base.UnaryOperatorType unaryOperator;
            // This switch matches exactly the three tokens IsUnaryOperatorToken accepts, so its
            // default branch is not reached after that check.
            switch (GetLookAheadTokenKind())
            {
                case Parser.TSQL.Base.TokenId.Addition:
                    Advance();
                    unaryOperator = Parser.TSQL.Base.UnaryOperatorType.Positive;
                    break;
                case Parser.TSQL.Base.TokenId.Subtraction:
                    Advance();
                    unaryOperator = Parser.TSQL.Base.UnaryOperatorType.Negative;
                    break;
                case Parser.TSQL.Base.TokenId.BitwiseNot:
                    Advance();
                    unaryOperator = Parser.TSQL.Base.UnaryOperatorType.BitwiseNot;
                    break;
                default:
                    return false;
            }

            SqlExpression operand;
            // For stacked signs such as "- -x" or "-~x", the nested call at level 7 reads the
            // inner sign and its operand; no binary operator has level 7, so that call returns
            // just the inner unary node.
            if (IsUnaryOperatorToken(GetLookAheadTokenKind()))
            {
                if (!ParseExpressionWithPrecedence(7, out operand)) return false;
            }
            else if (AheadIsOperandStart(false, false))
            {
                // The sign binds to a single primary operand, so "-a * b" becomes (-a) * b, and
                // the loop below folds the multiplication.
                if (!ParsePrimaryExpression(out operand)) return false;
            }
            else
            {
                // A sign followed by a token that cannot start an operand fails the whole parse.
                return false;
            }

            var unary = new UnaryExpression3(RangeFrom(start)) { Operand = operand };
            unary.SetOperatorType(unaryOperator);
            left = unary;
        }
        else if (!ParsePrimaryExpression(out left))
        {
            return false;
        }

        // End offsets always come from the last consumed token, so they are kept current after
        // every step that consumes input.
        left.EndOffset = Token.EndOffset;

        while (true)
        {
            // A level of 0 means the lookahead is not a binary operator, which ends the
            // expression. A level below the minimum also ends it, leaving that operator for a
            // caller that started at a lower level.
            int precedence = GetBinaryPrecedence(GetLookAheadTokenKind());
            if (precedence == 0 || precedence < minPrecedence) break;

            // No case exists for levels 2 or 7 because GetBinaryPrecedence never returns them.
            switch (precedence)
            {
                case 6:
                {
                    Parser.TSQL.Base.OperatorType multiplicativeOperator;
                    switch (GetLookAheadTokenKind())
                    {
                        case Parser.TSQL.Base.TokenId.Multiplication:
                            Advance();
                            multiplicativeOperator = Parser.TSQL.Base.OperatorType.Multiplication;
                            break;
                        case Parser.TSQL.Base.TokenId.Division:
                            Advance();
                            multiplicativeOperator = Parser.TSQL.Base.OperatorType.Division;
                            break;
                        case Parser.TSQL.Base.TokenId.PercentageSign:
                            Advance();
                            multiplicativeOperator = Parser.TSQL.Base.OperatorType.Modulo;
                            break;
                        default:
                            return false;
                    }

                    var product = new BinaryExpression2(RangeFrom(start));
                    product.SetOperatorType(multiplicativeOperator);
                    product.Left = left;
                    // Reading the right side at level 7 limits it to one factor, so "a / b * c" is
                    // folded as (a / b) * c on the next pass of the loop.
                    if (!ParseExpressionWithPrecedence(7, out SqlExpression rightFactor)) return false;
                    product.Right = rightFactor;
                    left = product;
                    left.EndOffset = Token.EndOffset;
                    break;
                }

                case 5:
                {
                    Parser.TSQL.Base.OperatorType additiveOperator;
                    // Bitwise AND, OR and XOR share the additive level, so "a + b & c" folds left
                    // to right as (a + b) & c.
                    switch (GetLookAheadTokenKind())
                    {
                        case Parser.TSQL.Base.TokenId.Addition:
                            Advance();
                            additiveOperator = Parser.TSQL.Base.OperatorType.Addition;
                            break;
                        case Parser.TSQL.Base.TokenId.Subtraction:
                            Advance();
                            additiveOperator = Parser.TSQL.Base.OperatorType.Subtraction;
                            break;
                        case Parser.TSQL.Base.TokenId.BitwiseAnd:
                            Advance();
                            additiveOperator = Parser.TSQL.Base.OperatorType.BitwiseAnd;
                            break;
                        case Parser.TSQL.Base.TokenId.BitwiseOr:
                            Advance();
                            additiveOperator = Parser.TSQL.Base.OperatorType.BitwiseOr;
                            break;
                        case Parser.TSQL.Base.TokenId.BitwiseXor:
                            Advance();
                            additiveOperator = Parser.TSQL.Base.OperatorType.BitwiseXor;
                            break;
                        default:
                            return false;
                    }

                    var sum = new BinaryExpression2(RangeFrom(start));
                    sum.SetOperatorType(additiveOperator);
                    sum.Left = left;
                    // The right side is read at level 6, so it absorbs multiplication: "a + b * c"
                    // gives a + (b * c). A following + or - stops the nested call, which keeps
                    // additive chains left-associative.
                    if (!ParseExpressionWithPrecedence(6, out SqlExpression rightTerm)) return false;
                    sum.Right = rightTerm;
                    left = sum;
                    left.EndOffset = Token.EndOffset;
                    break;
                }

                case 4:
                {
                    // The inner loop can run again only after a quantified comparison, because a
                    // plain right side read at level 4 has already consumed any further comparison
                    // operators.
                    while (IsComparisonOperatorToken(GetLookAheadTokenKind()))
                    {
                        Parser.TSQL.Base.OperatorType comparisonOperator;
                        switch (GetLookAheadTokenKind())
                        {
                            case Parser.TSQL.Base.TokenId.Equality:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.Equality;
                                break;
                            case Parser.TSQL.Base.TokenId.GreaterThan:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.GreaterThan;
                                break;
                            case Parser.TSQL.Base.TokenId.LessThan:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.LessThan;
                                break;
                            case Parser.TSQL.Base.TokenId.GreaterThanOrEqual:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.GreaterThanOrEqual;
                                break;
                            case Parser.TSQL.Base.TokenId.LessThanOrEqual:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.LessThanOrEqual;
                                break;
                            case Parser.TSQL.Base.TokenId.Inequality:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.Inequality;
                                break;
                            case Parser.TSQL.Base.TokenId.NotGreaterThan:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.NotGreaterThan;
                                break;
                            case Parser.TSQL.Base.TokenId.NotLessThan:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.NotLessThan;
                                break;
                            // These two tokens are recorded as old-style left and right outer join
                            // operators, using the same binary node as the other comparisons.
                            case Parser.TSQL.Base.TokenId.MultiplicationAssignment:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.OldStyleLeftJoin;
                                break;
                            case Parser.TSQL.Base.TokenId.AssignmentMultiplication:
                                Advance();
                                comparisonOperator = Parser.TSQL.Base.OperatorType.OldStyleRightJoin;
                                break;
                            default:
                                return false;
                        }

                        var comparison = new BinaryExpression2(RangeFrom(start));
                        comparison.SetOperatorType(comparisonOperator);
                        comparison.Left = left;

                        // Signs are allowed to start the right side here, so "x > -1" is parsed as
                        // a plain comparison; the nested call reads the sign itself.
                        if (AheadIsOperandStart(true, false))
                        {
                            // At level 4 the right side takes further comparisons, so "a = b = c"
                            // nests as a = (b = c), while BETWEEN, LIKE, IN, NOT and AND end it.
                            if (!ParseExpressionWithPrecedence(4, out SqlExpression comparand)) return false;
                            comparison.Right = comparand;
                        }
                        else
                        {
                            // ALL / ANY / SOME ( subquery )
                            Parser.TSQL.Base.QuantifiedComparisonType quantifier;
                            switch (GetLookAheadTokenKind())
                            {
                                case Parser.TSQL.Base.TokenId.All:
                                    Advance();
                                    quantifier = Parser.TSQL.Base.QuantifiedComparisonType.All;
                                    break;
                                case Parser.TSQL.Base.TokenId.Any:
                                // ANY and SOME both map to the same quantifier, so the tree does
                                // not tell them apart.
                                case Parser.TSQL.Base.TokenId.Some:
                                    Advance();
                                    quantifier = Parser.TSQL.Base.QuantifiedComparisonType.Some;
                                    break;
                                default:
                                    return false;
                            }

                            // The left operand is stored both here and as the comparison's Left,
                            // so the same node object is referenced from two places.
                            var quantified = new QuantifiedComparison(RangeFrom(start)) { Operand = left };
                            quantified.SetComparisonType(quantifier);

                            // The subquery must be wrapped in parentheses; a missing "(" or ")"
                            // fails the parse.
                            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen)) return false;

                            if (!ParseQueryExpressionClauses(out QueryExpressionNode subquery))
                                return false;
                            else
                                quantified.Subquery = subquery;

                            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;

                            comparison.Right = quantified;
                        }

                        // The finished comparison becomes the left side for any further operator.
                        left = comparison;
                        left.EndOffset = Token.EndOffset;
                    }
                    break;
                }

                case 3:
                {
                    // IS [NOT] NULL: the tested value in Operand and NOT as the negated flag of a
                    // NotExpression2, as the sibling parsers build it and AstConverter reads it.
                    if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Is)
                    {
                        Advance();
                        var isNull = new NotExpression2(RangeFrom(start)) { Operand = left };
                        isNull.SetNegated(TryConsumeToken(Parser.TSQL.Base.TokenId.Not));
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Null)) return false;
                        left = isNull;
                        break;
                    }

                    // A NOT here follows an operand, because GetBinaryPrecedence gives NOT level
                    // 3. It must be followed by BETWEEN, LIKE or IN, or the default branch fails.
                    bool negated = false;
                    if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Not)
                    {
                        Advance();
                        negated = true;
                    }

                    switch (GetLookAheadTokenKind())
                    {
                        // [NOT] BETWEEN lower AND upper
                        case Parser.TSQL.Base.TokenId.Between:
                        {
                            Advance();
                            // Both bounds are read at level 4 so that the AND is not taken as a
                            // conjunction: "x BETWEEN 1 AND 5 AND y = 2" takes bounds 1 and 5, and
                            // the loop then folds "AND y = 2" at level 1.
                            if (!ParseExpressionWithPrecedence(4, out SqlExpression lowerBound)) return false;
                            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.And)) return false;
                            if (!ParseExpressionWithPrecedence(4, out SqlExpression upperBound)) return false;

                            // The tested value goes in Condition, the lower bound in ThenBranch
                            // and the upper bound in ElseBranch. This case sets no end offset of
                            // its own; the update after the switch sets it.
                            var between = new TernaryExpression(RangeFrom(start)) { Condition = left, ThenBranch = lowerBound, ElseBranch = upperBound };
                            between.SetNegated(negated);
                            left = between;
                            break;
                        }

                        // [NOT] LIKE pattern [ESCAPE 'c']
                        case Parser.TSQL.Base.TokenId.Like:
                        {
                            Advance();
                            // Reading the pattern at level 2 stops it before AND, so a following
                            // AND joins the whole LIKE predicate rather than the pattern.
                            if (!ParseExpressionWithPrecedence(2, out SqlExpression pattern)) return false;

                            // The escape stays null when no ESCAPE clause follows.
                            QuotedStringLiteral escape = null;
                            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Escape)
                            {
                                Advance();
                                if (!ParseStringLiteral(out escape)) return false;
                            }

                            var like = new BinaryPredicateNode(RangeFrom(start)) { LeftOperand = left, RightOperand = pattern };
                            like.SetIsNegated(negated);
                            like.Escape = escape;
                            left = like;
                            break;
                        }

                        // [NOT] IN ( subquery | value { , value } )
                        case Parser.TSQL.Base.TokenId.In:
                        {
                            Advance();
                            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen)) return false;

                            // The node becomes the current left side before its contents are read;
                            // its end offset is set again after the closing parenthesis by the
                            // update below the switch.
                            var inPredicate = new NegatableConditionNode(RangeFrom(start)) { Left = left };
                            inPredicate.SetNegated(negated);
                            left = inPredicate;
                            left.EndOffset = Token.EndOffset;

                            // A list starting with SELECT, or one that AheadIsPairStart accepts,
                            // is read as a subquery and stored in Operator; otherwise a value list
                            // is read into Operands.
                            if (AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Select) || AheadIsPairStart())
                            {
                                if (!ParseQueryExpressionClauses(out QueryExpressionNode inQuery))
                                    return false;
                                else
                                    inPredicate.Operator = inQuery;
                            }
                            else if (AheadIsOperandStart(true, true))
                            {
                                // The list needs at least one value, so "IN ()" fails at the else
                                // branch below. Later values must each follow a comma.
                                if (!ParseJoinOperand(out SqlExpression firstValue))
                                    return false;
                                else
                                    inPredicate.Operands.Add(firstValue);

                                while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                                {
                                    Advance();
                                    if (!ParseJoinOperand(out SqlExpression nextValue))
                                        return false;
                                    else
                                        inPredicate.Operands.Add(nextValue);
                                }
                            }
                            else
                            {
                                return false;
                            }

                            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;
                            break;
                        }

                        default:
                            return false;
                    }
                    break;
                }

                case 1:
                {
                    // The node is created before AND is consumed so that its range starts at the
                    // first token of the left conjunct.
                    var conjunction = new BinaryExpression2(RangeFrom(start));
                    conjunction.SetOperatorType(Parser.TSQL.Base.OperatorType.And);
                    conjunction.Left = left;

                    // GetBinaryPrecedence returns 1 only for And, so this consume matches the
                    // token that selected this case.
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.And)) return false;

                    // The right conjunct is read at level 2, which lets it start with NOT but
                    // stops it at the next AND, so "a AND b AND c" folds as (a AND b) AND c.
                    if (!ParseExpressionWithPrecedence(2, out SqlExpression rightConjunct)) return false;
                    conjunction.Right = rightConjunct;
                    left = conjunction;
                    left.EndOffset = Token.EndOffset;
                    break;
                }
            }

            // Refreshing the end offset after every fold keeps the current left node covering
            // everything consumed so far.
            left.EndOffset = Token.EndOffset;
        }

        expression = left;
        expression.EndOffset = Token.EndOffset;
        return true;

        // Checks the lookahead token kind first, then each lookahead predicate in turn; the first
        // one that holds makes the result true.
        bool AheadIsOperandStart(bool allowUnaryOperator, bool allowSelect) =>
            IsOperandStartToken(GetLookAheadTokenKind(), allowUnaryOperator)
            || (allowSelect && AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Select))
            || AheadIsIdentifier()
            || AheadIsTableFunctionCall()
            || AheadIsExpressionStart()
            || AheadIsStatementKeyword()
            || AheadIsRankingFunctionCall();

        static bool IsUnaryOperatorToken(Parser.TSQL.Base.TokenId kind) =>
            kind == Parser.TSQL.Base.TokenId.Addition
            || kind == Parser.TSQL.Base.TokenId.BitwiseNot
            || kind == Parser.TSQL.Base.TokenId.Subtraction;

        // "*" counts as an operand start. The three sign tokens count only when allowUnaryOperator
        // is set.
        static bool IsOperandStartToken(Parser.TSQL.Base.TokenId kind, bool allowUnaryOperator)
        {
            switch (kind)
            {
                case Parser.TSQL.Base.TokenId.Dot:
                case Parser.TSQL.Base.TokenId.HexIntegerLiteral:
                case Parser.TSQL.Base.TokenId.LocalVar:
                case Parser.TSQL.Base.TokenId.MoneyLiteral:
                case Parser.TSQL.Base.TokenId.OpenBrace:
                case Parser.TSQL.Base.TokenId.OpenParen:
                case Parser.TSQL.Base.TokenId.StringLiteral:
                case Parser.TSQL.Base.TokenId.TempVar:
                case Parser.TSQL.Base.TokenId.IntegerLiteral:
                case Parser.TSQL.Base.TokenId.Multiplication:
                case Parser.TSQL.Base.TokenId.RealLiteral:
                case Parser.TSQL.Base.TokenId.Case:
                case Parser.TSQL.Base.TokenId.Coalesce:
                case Parser.TSQL.Base.TokenId.Current_Timestamp:
                case Parser.TSQL.Base.TokenId.Current_User:
                case Parser.TSQL.Base.TokenId.Null:
                case Parser.TSQL.Base.TokenId.Nullif:
                case Parser.TSQL.Base.TokenId.Session_User:
                case Parser.TSQL.Base.TokenId.System_User:
                case Parser.TSQL.Base.TokenId.User:
                    return true;
                case Parser.TSQL.Base.TokenId.Addition:
                case Parser.TSQL.Base.TokenId.BitwiseNot:
                case Parser.TSQL.Base.TokenId.Subtraction:
                    return allowUnaryOperator;
                default:
                    return false;
            }
        }

        // Holds the same ten tokens as the comparison switch in the level 4 case, so every token
        // accepted here has an operator mapping there.
        static bool IsComparisonOperatorToken(Parser.TSQL.Base.TokenId kind)
        {
            switch (kind)
            {
                case Parser.TSQL.Base.TokenId.AssignmentMultiplication:
                case Parser.TSQL.Base.TokenId.Equality:
                case Parser.TSQL.Base.TokenId.GreaterThan:
                case Parser.TSQL.Base.TokenId.GreaterThanOrEqual:
                case Parser.TSQL.Base.TokenId.Inequality:
                case Parser.TSQL.Base.TokenId.LessThan:
                case Parser.TSQL.Base.TokenId.LessThanOrEqual:
                case Parser.TSQL.Base.TokenId.MultiplicationAssignment:
                case Parser.TSQL.Base.TokenId.NotGreaterThan:
                case Parser.TSQL.Base.TokenId.NotLessThan:
                    return true;
                default:
                    return false;
            }
        }

        // "+" and "-" are also signs: at the start of an operand they are read as unary operators,
        // and after an operand they get binary level 5 here. Any token that is not an operator
        // falls to 0, which ends the loop.
        static int GetBinaryPrecedence(Parser.TSQL.Base.TokenId kind)
        {
            switch (kind)
            {
                case Parser.TSQL.Base.TokenId.Division:
                case Parser.TSQL.Base.TokenId.Multiplication:
                case Parser.TSQL.Base.TokenId.PercentageSign:
                    return 6;
                case Parser.TSQL.Base.TokenId.Addition:
                case Parser.TSQL.Base.TokenId.BitwiseAnd:
                case Parser.TSQL.Base.TokenId.BitwiseOr:
                case Parser.TSQL.Base.TokenId.BitwiseXor:
                case Parser.TSQL.Base.TokenId.Subtraction:
                    return 5;
                case Parser.TSQL.Base.TokenId.Between:
                case Parser.TSQL.Base.TokenId.In:
                case Parser.TSQL.Base.TokenId.Is:
                case Parser.TSQL.Base.TokenId.Like:
                case Parser.TSQL.Base.TokenId.Not:
                    return 3;
                case Parser.TSQL.Base.TokenId.And:
                    return 1;
                default:
                    return IsComparisonOperatorToken(kind) ? 4 : 0;
            }
        }
    }

    /// <summary>
    /// Level 1 reads a complete expression, including AND chains and a leading NOT.
    /// </summary>
    private bool ParseTopLevelExpression(out SqlExpression expression)
    {
        return ParseExpressionWithPrecedence(1, out expression);
    }

    /// <summary>
    /// Level 2 allows a leading NOT and every operator except AND.
    /// </summary>
    private bool ParseNotOperand(out SqlExpression expression)
    {
        return ParseExpressionWithPrecedence(2, out expression);
    }

    /// <summary>
    /// Level 3 takes BETWEEN, LIKE, IN, an infix NOT, comparisons and arithmetic, but takes no
    /// leading NOT branch and no AND.
    /// </summary>
    private bool ParsePredicateOperand(out SqlExpression expression)
    {
        return ParseExpressionWithPrecedence(3, out expression);
    }

    /// <summary>
    /// Level 4 takes arithmetic and comparisons and stops at BETWEEN, LIKE, IN, NOT and AND.
    /// </summary>
    private bool ParseComparisonOperand(out SqlExpression expression)
    {
        return ParseExpressionWithPrecedence(4, out expression);
    }

    /// <summary>
    /// Level 5 takes additive, bitwise and multiplicative operators and stops at the first
    /// comparison.
    /// </summary>
    private bool ParseAdditiveOperand(out SqlExpression expression)
    {
        return ParseExpressionWithPrecedence(5, out expression);
    }

    /// <summary>
    /// Level 6 takes factors joined by *, / and % and stops at +, -, &amp;, | and ^.
    /// </summary>
    private bool ParseMultiplicativeOperand(out SqlExpression expression)
    {
        return ParseExpressionWithPrecedence(6, out expression);
    }

    /// <summary>
    /// Level 7 reads one operand with any leading signs and folds no binary operator.
    /// </summary>
    private bool ParseUnaryOperand(out SqlExpression expression)
    {
        return ParseExpressionWithPrecedence(7, out expression);
    }

    private bool ParseFormatOption(out ColumnDefinitionNode6 formatOption)
    {
        // The node's range starts at the option keyword, and its end is set once the value is
        // read.
        formatOption = new ColumnDefinitionNode6(LookAheadToken.TextRange);

        var token = GetLookAheadTokenKind();

        // Each option's value lands in a differently named field: FIELD_TERMINATOR in Default,
        // STRING_DELIMITER in Name, FIRST_ROW in DataType, DATE_FORMAT in Scale, USE_TYPE_DEFAULT
        // in Collation, ENCODING in Length and PARSER_VERSION in Comment. Only that one field is
        // assigned for a given option.
        switch (token)
        {
            // FIELD_TERMINATOR = 'string'
            case Parser.TSQL.Base.TokenId.Field_Terminator:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseStringLiteral(out QuotedStringLiteral fieldTerminator))
                    return false;
                else
                    formatOption.Default = fieldTerminator;

                break;

            // STRING_DELIMITER = 'string'
            case Parser.TSQL.Base.TokenId.String_Delimiter:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseStringLiteral(out QuotedStringLiteral stringDelimiter))
                    return false;
                else
                    formatOption.Name = stringDelimiter;

                break;

            // FIRST_ROW = number
            case Parser.TSQL.Base.TokenId.First_Row:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                // FIRST_ROW is the only option here whose value is read as a numeric token instead
                // of a quoted string.
                if (!ParseTokenValue(out NumericLiteral firstRow))
                    return false;
                else
                    formatOption.DataType = firstRow;

                break;

            // DATE_FORMAT = 'string'
            case Parser.TSQL.Base.TokenId.Date_Format:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseStringLiteral(out QuotedStringLiteral dateFormat))
                    return false;
                else
                    formatOption.Scale = dateFormat;

                break;

            // USE_TYPE_DEFAULT = TRUE | FALSE
            case Parser.TSQL.Base.TokenId.Use_Type_Default:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                // The TRUE or FALSE value is read by ParseBooleanLiteral into a generic node
                // rather than a string literal.
                if (!ParseBooleanLiteral(out GenericNode useTypeDefault))
                    return false;
                else
                    formatOption.Collation = useTypeDefault;

                break;

            // ENCODING = 'string'
            case Parser.TSQL.Base.TokenId.Encoding:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseStringLiteral(out QuotedStringLiteral encoding))
                    return false;
                else
                    formatOption.Length = encoding;

                break;

            // PARSER_VERSION = 'string'
            case Parser.TSQL.Base.TokenId.Parser_Version:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseStringLiteral(out QuotedStringLiteral parserVersion))
                    return false;
                else
                    formatOption.Comment = parserVersion;

                break;

            // An unrecognised keyword fails without consuming any token.
            default: return false;
        }

        // The end offset is the last token of the option's value.
        formatOption.EndOffset = Token.EndOffset;

        return true;
    }

    private bool ParseFileOptionList(out ItemListNode8 options)
    {
        // The list's range starts at the token that the next line skips.
        options = new ItemListNode8(LookAheadToken.TextRange);

        // The lookahead token is skipped without checking its kind, so callers must call this only
        // when the token that opens the list is next; the closing ')' is required below.
        Advance();

        // At least one option is required, so an empty list fails.
        if (!ParseFileOption(out ExternalFileOption firstOption))
            return false;
        else
            options.Items.Add(firstOption);

        // Options are comma separated, and nothing here rejects the same option given twice; each
        // occurrence adds its own node.
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            if (!ParseFileOption(out ExternalFileOption nextOption))
                return false;
            else
                options.Items.Add(nextOption);
        }

        // A missing ')' fails the whole list even though all of its options parsed.
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;

        options.EndOffset = Token.EndOffset;

        return true;
    }

    private bool ParseFileOption(out ExternalFileOption fileOption)
    {
        // Values are stored by option: CONTENT in Value, FILE_NAME in Condition, PLATFORM in
        // Target, PARAMETERS in Fallback and ENVIRONMENT_VARIABLES in Alias.
        fileOption = new ExternalFileOption(LookAheadToken.TextRange);

        var token = GetLookAheadTokenKind();

        switch (token)
        {
            // CONTENT = 'string'
            case Parser.TSQL.Base.TokenId.Content:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseStringLiteral(out QuotedStringLiteral content))
                    return false;
                else
                    fileOption.Value = content;

                break;

            // FILE_NAME = 'string'
            case Parser.TSQL.Base.TokenId.File_Name:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseStringLiteral(out QuotedStringLiteral fileName))
                    return false;
                else
                    fileOption.Condition = fileName;

                break;

            // PLATFORM = identifier
            case Parser.TSQL.Base.TokenId.Platform:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                // PLATFORM is the only file option whose value is an identifier rather than a
                // quoted string.
                if (!ParseIdentifier2(out SimpleName platform))
                    return false;
                else
                    fileOption.Target = platform;

                break;

            // PARAMETERS = 'string'
            case Parser.TSQL.Base.TokenId.Parameters:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseStringLiteral(out QuotedStringLiteral parameters))
                    return false;
                else
                    fileOption.Fallback = parameters;

                break;

            // ENVIRONMENT_VARIABLES = 'string'
            case Parser.TSQL.Base.TokenId.Environment_Variables:

                Advance();

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseStringLiteral(out QuotedStringLiteral environmentVariables))
                    return false;
                else
                    fileOption.Alias = environmentVariables;

                break;

            // An unrecognised keyword fails without consuming any token.
            default: return false;
        }

        fileOption.EndOffset = Token.EndOffset;

        return true;
    }

    private bool ParseResourcePoolOption(out ResourcePoolItemNode2 poolOption)
    {
        // One node is built per option, and the slot its value fills matches the item type set for
        // it.
        poolOption = new ResourcePoolItemNode2(LookAheadToken.TextRange);

        var token = GetLookAheadTokenKind();

        switch (token)
        {
            // MAX_CPU_PERCENT = value
            case Parser.TSQL.Base.TokenId.Max_Cpu_Percent:

                Advance();
                // The item type is set before "=" is checked, so a node that fails later still
                // records which option it was.
                poolOption.SetItemType(Parser.TSQL.Base.ExternalResourcePoolItemType.MaxCpuPercent);

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                // The value is read by ParseBooleanExpression and goes into First;
                // MAX_MEMORY_PERCENT uses Second and MAX_PROCESSES uses Third.
                if (!ParseBooleanExpression(out SqlExpression maxCpuPercent))
                    return false;
                else
                    poolOption.First = maxCpuPercent;

                break;

            // MAX_MEMORY_PERCENT = value
            case Parser.TSQL.Base.TokenId.Max_Memory_Percent:

                Advance();
                poolOption.SetItemType(Parser.TSQL.Base.ExternalResourcePoolItemType.MaxMemoryPercent);

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseBooleanExpression(out SqlExpression maxMemoryPercent))
                    return false;
                else
                    poolOption.Second = maxMemoryPercent;

                break;

            // MAX_PROCESSES = value
            case Parser.TSQL.Base.TokenId.Max_Processes:

                Advance();
                poolOption.SetItemType(Parser.TSQL.Base.ExternalResourcePoolItemType.MaxProcesses);

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;

                if (!ParseBooleanExpression(out SqlExpression maxProcesses))
                    return false;
                else
                    poolOption.Third = maxProcesses;

                break;

            // Any other keyword fails without consuming a token or setting an item type.
            default: return false;
        }

        // The end offset is the last token of the parsed value.
        poolOption.EndOffset = Token.EndOffset;

        return true;
    }
}
#nullable restore
