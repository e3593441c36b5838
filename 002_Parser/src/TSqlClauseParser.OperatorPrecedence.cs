/*
 * Parses several T-SQL constructs into syntax nodes and reports success as a bool, with the node
 * returned through an out parameter. Bulk-import options, external library options and external
 * resource pool limits each read a keyword, then the token of kind 39, then a value, and store
 * that value in a property chosen by the keyword. Expressions are parsed by precedence climbing in
 * ParseExpression, which calls itself with higher minimum levels for right operands; the wrapper
 * methods at the end enter it at fixed levels. Every parser reads the shared token stream through
 * LookAheadToken, Token and Advance, so each call must start with the lookahead on the construct's
 * first token.
 */
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads one bulk-import option and returns false on an unknown keyword, a missing token of
    /// kind 39 or a bad value. The out node is created before any check, so on false the caller
    /// gets a partly filled node rather than null and must go by the return value.
    /// </summary>
    private bool ParseBulkInsertOption(out ColumnDefinitionNode6? preferences)
    {
        preferences = new ColumnDefinitionNode6(LookAheadToken.TextRange);

        // Only the keyword decides which property gets the value, and each call fills exactly one
        // property, so a list of options needs one call and one node per option.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Field_Terminator:
            {
                Advance();

                // Every option needs the token of kind 39 between the keyword and its value;
                // without it the method stops here with the keyword already consumed.
                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                QuotedStringLiteral? fieldTerminator;

                if (!ParseStringOperand(out fieldTerminator))
                {
                    return false;
                }
                // The FIELD_TERMINATOR string is stored in Default; the other cases store their
                // values in Name, DataType, Scale, Collation, Length and Comment.
                preferences.Default = fieldTerminator;
                break;
            }
            case TokenId.String_Delimiter:
            {
                Advance();

                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                QuotedStringLiteral? stringDelimiter;

                if (!ParseStringOperand(out stringDelimiter))
                {
                    return false;
                }
                preferences.Name = stringDelimiter;
                break;
            }
            case TokenId.First_Row:
            {
                Advance();

                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                NumericLiteral? firstRow;

                // FIRST_ROW is the only option whose value goes through ParseIdentifierToken, and
                // it yields a NumericLiteral, not a quoted string.
                if (!ParseIdentifierToken(out firstRow))
                {
                    return false;
                }
                preferences.DataType = firstRow;
                break;
            }
            case TokenId.Date_Format:
            {
                Advance();

                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                QuotedStringLiteral? dateFormat;

                if (!ParseStringOperand(out dateFormat))
                {
                    return false;
                }
                preferences.Scale = dateFormat;
                break;
            }
            case TokenId.Use_Type_Default:
            {
                Advance();
                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                GenericNode? value;
                // USE_TYPE_DEFAULT takes its value from ParseBooleanLiteral, so it is stored as a
                // GenericNode.
                if (!ParseBooleanLiteral(out value))
                {
                    return false;
                }

                preferences.Collation = value;
                break;
            }
            case TokenId.Encoding:
            {
                Advance();

                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                QuotedStringLiteral? encoding;

                if (!ParseStringOperand(out encoding))
                {
                    return false;
                }
                preferences.Length = encoding;
                break;
            }
            case TokenId.Parser_Version:
            {
                Advance();

                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                QuotedStringLiteral? parserVersion;

                if (!ParseStringOperand(out parserVersion))
                {
                    return false;
                }
                preferences.Comment = parserVersion;
                break;
            }
            // An unrecognized keyword fails without Advance, so the lookahead is left in place for
            // the caller.
            default:
                return false;
        }

        // Taking the end from Token after the value is read makes the node cover keyword, token of
        // kind 39 and value.
        preferences.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses a comma-separated list of external library options, closed by a token of kind 5, into
    /// the node's Items. At least one option is required, and repeated options are added again,
    /// each as its own item.
    /// </summary>
    private bool ParseExternalLibraryClause(out ItemListNode8? clause)
    {
        clause = new ItemListNode8(LookAheadToken.TextRange);

        // Skips the current lookahead without checking its kind, so the caller must have already
        // matched the token that opens the list.
        Advance();

        ExternalFileOption? option;

        if (!ParseExternalLibraryOption(out option))
        {
            return false;
        }
        clause.Items.Add(option);

        // Each comma must be followed by another option; a trailing comma makes the next
        // ParseExternalLibraryOption call fail.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            ExternalFileOption? nextOption;

            if (!ParseExternalLibraryOption(out nextOption))
            {
                return false;
            }
            clause.Items.Add(nextOption);
        }

        // The list ends only at a token of kind 5; any other token after the last option fails the
        // clause.
        if (!TryConsumeToken((TokenId)5))
        {
            return false;
        }

        // Items were added in source order, and the node's end is set only after the closing token
        // has been consumed.
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one external library option with the same keyword, token of kind 39, value shape as
    /// the bulk options. CONTENT goes to Value, FILE_NAME to Condition, PLATFORM to Target,
    /// PARAMETERS to Fallback and ENVIRONMENT_VARIABLES to Alias.
    /// </summary>
    private bool ParseExternalLibraryOption(out ExternalFileOption? option)
    {
        // As in the bulk option parser, the node exists before validation, so a false result still
        // leaves a partial node in the out parameter.
        option = new ExternalFileOption(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Content:
            {
                Advance();

                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                QuotedStringLiteral? content;

                if (!ParseStringOperand(out content))
                {
                    return false;
                }
                option.Value = content;
                break;
            }
            case TokenId.File_Name:
            {
                Advance();
                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                QuotedStringLiteral? filename;

                if (!ParseStringOperand(out filename))
                {
                    return false;
                }
                option.Condition = filename;
                break;
            }
            case TokenId.Platform:
            {
                Advance();
                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                SimpleName? platform;

                // PLATFORM is the only option read as a name token into a SimpleName rather than
                // as a quoted string.
                if (!ParseObjectNameToken(out platform))
                {
                    return false;
                }
                option.Target = platform;
                break;
            }
            case TokenId.Parameters:
            {
                Advance();
                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                QuotedStringLiteral? parameters;

                if (!ParseStringOperand(out parameters))
                {
                    return false;
                }
                option.Fallback = parameters;
                break;
            }
            case TokenId.Environment_Variables:
            {
                Advance();
                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                QuotedStringLiteral? environmentVariables;

                if (!ParseStringOperand(out environmentVariables))
                {
                    return false;
                }
                option.Alias = environmentVariables;
                break;
            }
            // Any other keyword fails with nothing consumed.
            default:
                return false;
        }

        option.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one resource pool limit, either MAX_CPU_PERCENT, MAX_MEMORY_PERCENT or MAX_PROCESSES,
    /// whose value can be a full expression through ParseOrExpression. The kind is kept twice: as
    /// the item type and as which of First, Second or Third holds the value.
    /// </summary>
    private bool ParseResourcePoolParameter(out ResourcePoolItemNode2? externalResourcePoolItem)
    {
        externalResourcePoolItem = new ResourcePoolItemNode2(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Max_Cpu_Percent:
            {
                Advance();

                // The item type is set before the token of kind 39 is checked, so even a failed
                // parse returns a node whose type matches the keyword.
                externalResourcePoolItem.SetItemType(ExternalResourcePoolItemType.MaxCpuPercent);

                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }
                SqlExpression? externalResourceItemValue;

                // The value is a general expression, not a literal, so something like 20 + 5 is
                // accepted here.
                if (!ParseOrExpression(out externalResourceItemValue))
                {
                    return false;
                }
                // The CPU limit goes to First; memory goes to Second and process count to Third,
                // and the other two stay unset.
                externalResourcePoolItem.First = externalResourceItemValue;
                break;
            }
            case TokenId.Max_Memory_Percent:
            {
                Advance();

                externalResourcePoolItem.SetItemType(ExternalResourcePoolItemType.MaxMemoryPercent);

                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                SqlExpression? externalResourceItemValue;

                if (!ParseOrExpression(out externalResourceItemValue))
                {
                    return false;
                }
                externalResourcePoolItem.Second = externalResourceItemValue;
                break;
            }
            case TokenId.Max_Processes:
            {
                Advance();

                externalResourcePoolItem.SetItemType(ExternalResourcePoolItemType.MaxProcesses);

                if (!TryConsumeToken((TokenId)39))
                {
                    return false;
                }

                SqlExpression? externalResourceItemValue;

                if (!ParseOrExpression(out externalResourceItemValue))
                {
                    return false;
                }
                externalResourcePoolItem.Third = externalResourceItemValue;
                break;
            }
            // An unknown keyword fails before the item type is set.
            default:
                return false;
        }

        // The end offset is taken after the value expression, so the node spans keyword through
        // value.
        externalResourcePoolItem.EndOffset = Token.EndOffset;

        return true;
    }


    /// <summary>
    /// Precedence-climbing parser: it reads one operand (NOT, a unary chain or a primary), then
    /// loops over binary operators whose level is at least minPrecedence. Levels are AND 1,
    /// NOT-prefix 2, BETWEEN/IN/LIKE/NOT 3, comparisons 4, additive and bitwise 5, multiplicative 6
    /// and unary 7. A right operand is parsed by a recursive call at a higher level, so tighter
    /// operators bind first and equal-level operators group to the left.
    /// </summary>
    private bool ParseExpression(int minPrecedence, out SqlExpression? result)
    {
        // result stays null on every false path; it is only assigned once the whole expression has
        // been parsed.
        result = null;
        // Every node built here, however deep the loop goes, starts at this offset, so a chain
        // like a + b * c gets nodes that all begin at a.
        int startOffset = LookAheadToken.StartOffset;
        SqlExpression? current;

        // A leading NOT is accepted only when the caller allows level 2 or lower, so an operand
        // parsed at level 3 or above cannot start with NOT.
        if (minPrecedence <= 2 && GetLookAheadTokenKind() == TokenId.Not)
        {
            Advance();

            SqlExpression? negatedExpression;
            // The negated operand is parsed at level 3: in NOT a = b AND c, the operand stops
            // before AND, giving (NOT (a = b)) AND c through the loop below.
            if (!ParseExpression(3, out negatedExpression))
            {
                return false;
            }
            current = new WrapperNode10(RangeFrom(startOffset)) { Inner5 = negatedExpression };
        }
        else
        {
            bool isUnary = false;
            // Every wrapper passes a level from 1 to 7, so this check always passes for them; only
            // a higher minimum would turn off unary operators.
            if (minPrecedence <= 7)
            {
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Addition:
                    case TokenId.BitwiseNot:
                    case TokenId.Subtraction:
                        isUnary = true;
                        break;
                    default:
                        isUnary = false;
                        break;
                }
            }

            if (isUnary)
            {
                UnaryOperatorType unaryOperatorType;
                // Advance is called only after the operator kind is known; the default branch
                // cannot be reached, because isUnary was set from the same three kinds.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Addition:
                        Advance();
                        unaryOperatorType = UnaryOperatorType.Positive;
                        break;
                    case TokenId.Subtraction:
                        Advance();
                        unaryOperatorType = UnaryOperatorType.Negative;
                        break;
                    case TokenId.BitwiseNot:
                        Advance();
                        unaryOperatorType = UnaryOperatorType.BitwiseNot;
                        break;
                    default:
                        return false;
                }

                bool nestedUnary;
                // A second sign or tilde right after the first, as in - -x or -~x, is handled by
                // recursion rather than by the primary-expression path.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Addition:
                    case TokenId.BitwiseNot:
                    case TokenId.Subtraction:
                        nestedUnary = true;
                        break;
                    default:
                        nestedUnary = false;
                        break;
                }

                if (nestedUnary)
                {
                    SqlExpression? nestedOperand;
                    // Parsing at level 7 lets the inner call take its own unary operator and
                    // primary and then stop, since no binary operator reaches level 7. So - -x
                    // becomes Negative(Negative(x)), with the inner node starting at the second
                    // operator.
                    if (!ParseExpression(7, out nestedOperand))
                    {
                        return false;
                    }
                    UnaryExpression3 unaryExpression = new UnaryExpression3(RangeFrom(startOffset))
                    {
                        Operand = nestedOperand
                    };
                    unaryExpression.SetOperatorType(unaryOperatorType);
                    current = unaryExpression;
                }
                else
                {
                    bool primaryStart;
                    // Lists the tokens that can start a primary expression; sign and tilde are
                    // absent because nested unary operators were already handled above.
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
                            primaryStart = true;
                            break;
                        default:
                            primaryStart = false;
                            break;
                    }

                    // Besides the listed tokens, an operand may start with an identifier, a table
                    // function call, a ranking function call, a statement keyword or whatever
                    // AheadIsExpressionStart accepts; anything else after a unary operator fails.
                    if (primaryStart || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart()
                        || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                    {
                        SqlExpression? primaryOperand;
                        if (!TryParseOperand(out primaryOperand))
                        {
                            return false;
                        }
                        // The unary operator wraps only the primary, so -x * y groups as (-x) * y,
                        // because the loop below sees the multiplication afterwards.
                        UnaryExpression3 unaryExpression = new UnaryExpression3(RangeFrom(startOffset))
                        {
                            Operand = primaryOperand
                        };
                        unaryExpression.SetOperatorType(unaryOperatorType);
                        current = unaryExpression;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            else if (!TryParseOperand(out current))
            {
                return false;
            }
        }

        // The first operand's end is taken from Token once it has been read, so its range is
        // correct even when no operator follows.
        current.EndOffset = Token.EndOffset;

        // Each pass folds one operator and its right operand into current; the loop stops at a
        // token that is not an operator or whose level is below minPrecedence.
        while (true)
        {
            // expression IS [NOT] NULL, a predicate of the LIKE/IN level (3), kept as NotExpression2
            // (Operand, negated for IS NOT NULL), the node AstConverter and the printers read.
            if (minPrecedence <= 3 && GetLookAheadTokenKind() == TokenId.Is)
            {
                Advance();
                var isNull = new NotExpression2(RangeFrom(startOffset)) { Operand = current };
                isNull.SetNegated(TryConsumeToken(TokenId.Not));
                if (!TryConsumeToken(TokenId.Null))
                {
                    return false;
                }
                isNull.EndOffset = Token.EndOffset;
                current = isNull;
                continue;
            }

            int operatorPrecedence;
            // Maps the lookahead to a level; 0 means the token ends the expression. For example, *
            // is 6, + is 5, = is 4, LIKE is 3 and AND is 1.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Division:
                case TokenId.Multiplication:
                case TokenId.PercentageSign:
                    operatorPrecedence = 6;
                    break;
                case TokenId.Addition:
                case TokenId.BitwiseAnd:
                case TokenId.BitwiseOr:
                case TokenId.BitwiseXor:
                case TokenId.Subtraction:
                    operatorPrecedence = 5;
                    break;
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
                    operatorPrecedence = 4;
                    break;
                case TokenId.Between:
                case TokenId.In:
                case TokenId.Like:
                case TokenId.Not:
                    operatorPrecedence = 3;
                    break;
                case TokenId.And:
                    operatorPrecedence = 1;
                    break;
                default:
                    operatorPrecedence = 0;
                    break;
            }

            // This is where precedence is enforced: when ParseExpression(6) meets +, level 5 is
            // below 6, so the + is left for an outer call that accepts level 5.
            if (operatorPrecedence == 0 || operatorPrecedence < minPrecedence)
            {
                break;
            }

            switch (operatorPrecedence)
            {
                // Multiplicative operators read the right side at level 7, so it is only a unary
                // operand or primary and a*b*c folds left as (a*b)*c over two loop passes.
                case 6:
                {
                    OperatorType operatorType;
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Multiplication:
                            Advance();
                            operatorType = OperatorType.Multiplication;
                            break;
                        case TokenId.Division:
                            Advance();
                            operatorType = OperatorType.Division;
                            break;
                        case TokenId.PercentageSign:
                            Advance();
                            operatorType = OperatorType.Modulo;
                            break;
                        default:
                            return false;
                    }

                    // The left operand is attached before the right side is parsed, and the node's
                    // range starts at the start of the whole expression, not at the operator.
                    BinaryExpression2 multiplicative = new BinaryExpression2(RangeFrom(startOffset));
                    multiplicative.SetOperatorType(operatorType);
                    multiplicative.Left = current;

                    SqlExpression? right;
                    if (!ParseExpression(7, out right))
                    {
                        return false;
                    }
                    multiplicative.Right = right;
                    multiplicative.EndOffset = Token.EndOffset;
                    current = multiplicative;
                    break;
                }
                // Additive and bitwise operators share level 5 and read the right side at level 6,
                // so a+b*c gives a+(b*c) while a-b-c gives (a-b)-c.
                case 5:
                {
                    OperatorType operatorType;
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Addition:
                            Advance();
                            operatorType = OperatorType.Addition;
                            break;
                        case TokenId.Subtraction:
                            Advance();
                            operatorType = OperatorType.Subtraction;
                            break;
                        case TokenId.BitwiseAnd:
                            Advance();
                            operatorType = OperatorType.BitwiseAnd;
                            break;
                        case TokenId.BitwiseOr:
                            Advance();
                            operatorType = OperatorType.BitwiseOr;
                            break;
                        case TokenId.BitwiseXor:
                            Advance();
                            operatorType = OperatorType.BitwiseXor;
                            break;
                        default:
                            return false;
                    }

                    BinaryExpression2 additive = new BinaryExpression2(RangeFrom(startOffset));
                    additive.SetOperatorType(operatorType);
                    additive.Left = current;

                    SqlExpression? right;
                    if (!ParseExpression(6, out right))
                    {
                        return false;
                    }
                    additive.Right = right;
                    additive.EndOffset = Token.EndOffset;
                    current = additive;
                    break;
                }
                // Comparisons read the right side at level 5, so a further comparison is left
                // for the loop below: a = b = c nests as (a = b) = c.
                case 4:
                {
                    SqlExpression? left = current;
                    bool moreComparisons;
                    // Each repeat takes the whole earlier comparison as its left side.
                    do
                    {
                        OperatorType comparisonType;
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Equality:
                                Advance();
                                comparisonType = OperatorType.Equality;
                                break;
                            case TokenId.GreaterThan:
                                Advance();
                                comparisonType = OperatorType.GreaterThan;
                                break;
                            case TokenId.LessThan:
                                Advance();
                                comparisonType = OperatorType.LessThan;
                                break;
                            case TokenId.GreaterThanOrEqual:
                                Advance();
                                comparisonType = OperatorType.GreaterThanOrEqual;
                                break;
                            case TokenId.LessThanOrEqual:
                                Advance();
                                comparisonType = OperatorType.LessThanOrEqual;
                                break;
                            case TokenId.Inequality:
                                Advance();
                                comparisonType = OperatorType.Inequality;
                                break;
                            case TokenId.NotGreaterThan:
                                Advance();
                                comparisonType = OperatorType.NotGreaterThan;
                                break;
                            case TokenId.NotLessThan:
                                Advance();
                                comparisonType = OperatorType.NotLessThan;
                                break;
                            case TokenId.MultiplicationAssignment:
                                Advance();
                                // The MultiplicationAssignment and AssignmentMultiplication tokens
                                // yield the OldStyleLeftJoin and OldStyleRightJoin comparison
                                // types, and they are parsed like any other comparison.
                                comparisonType = OperatorType.OldStyleLeftJoin;
                                break;
                            case TokenId.AssignmentMultiplication:
                                Advance();
                                comparisonType = OperatorType.OldStyleRightJoin;
                                break;
                            default:
                                return false;
                        }

                        BinaryExpression2 comparison = new BinaryExpression2(RangeFrom(startOffset));
                        comparison.SetOperatorType(comparisonType);
                        comparison.Left = left;

                        // Unlike the primary list above, sign and tilde are allowed here, because
                        // the right side goes through ParseExpression and can start with a unary
                        // operator.
                        bool operandStart;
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
                                operandStart = true;
                                break;
                            default:
                                operandStart = false;
                                break;
                        }

                        if (operandStart || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart()
                            || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                        {
                            SqlExpression? right;
                            if (!ParseExpression(5, out right))
                            {
                                return false;
                            }
                            comparison.Right = right;
                        }
                        else
                        {
                            // If the right side does not look like an expression, it must be a
                            // quantifier followed by a subquery; otherwise the comparison fails
                            // with its operator already consumed.
                            QuantifiedComparisonType quantifier;
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.All:
                                    Advance();
                                    quantifier = QuantifiedComparisonType.All;
                                    break;
                                case TokenId.Any:
                                // ANY and SOME both map to the Some quantifier, so the tree does
                                // not record which of the two words was written.
                                case TokenId.Some:
                                    Advance();
                                    quantifier = QuantifiedComparisonType.Some;
                                    break;
                                default:
                                    return false;
                            }

                            // The quantified node also holds the comparison's left operand, so
                            // that operand appears both in this node and as the comparison's Left.
                            QuantifiedComparison quantifiedComparison = new QuantifiedComparison(RangeFrom(startOffset))
                            {
                                Operand = left
                            };
                            quantifiedComparison.SetComparisonType(quantifier);

                            // The subquery must be enclosed by tokens of kind 21 and 5; a missing
                            // token on either side fails the comparison.
                            if (!TryConsumeToken((TokenId)21))
                            {
                                return false;
                            }
                            QueryExpressionNode? subquery;

                            if (!ParseSelectQueryBody(out subquery))
                            {
                                return false;
                            }
                            quantifiedComparison.Subquery = subquery;

                            if (!TryConsumeToken((TokenId)5))
                            {
                                return false;
                            }
                            comparison.Right = quantifiedComparison;
                        }

                        // The finished comparison becomes the left operand for any comparison that
                        // follows in this do-while loop.
                        left = comparison;
                        left.EndOffset = Token.EndOffset;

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
                    while (moreComparisons);

                    current = left;
                    break;
                }
                case 3:
                {
                    // Level 3 covers BETWEEN, LIKE, IN and a NOT in front of one of them, as in a
                    // NOT IN (...); the tested value is the operand parsed so far.
                    SqlExpression? firstOperand = null;
                    SqlExpression? secondOperand = null;
                    QuotedStringLiteral? escapeCharacterLiteral = null;
                    SqlExpression? predicate = current;
                    bool isPredicate;
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Between:
                        case TokenId.In:
                        case TokenId.Like:
                        case TokenId.Not:
                            isPredicate = true;
                            break;
                        default:
                            isPredicate = false;
                            break;
                    }
                    // Level 3 is given only to these four tokens, so this branch is always taken
                    // once the outer switch reaches case 3.
                    if (isPredicate)
                    {
                        bool isNegated = false;
                        // NOT is consumed only as a prefix of the predicate keyword; NOT followed
                        // by anything other than BETWEEN, LIKE or IN fails in the default branch
                        // below.
                        if (GetLookAheadTokenKind() == TokenId.Not)
                        {
                            Advance();
                            isNegated = true;
                        }
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Between:
                            {
                                Advance();
                                // Both bounds are parsed at level 4, so the low bound stops before
                                // any token below that level, leaving the token of kind 64 for
                                // TryConsumeToken. a BETWEEN 1 + 1 AND 5 gives bounds 1 + 1 and 5.
                                if (!ParseExpression(4, out firstOperand))
                                {
                                    return false;
                                }
                                if (!TryConsumeToken((TokenId)64))
                                {
                                    return false;
                                }
                                if (!ParseExpression(4, out secondOperand))
                                {
                                    return false;
                                }
                                // The BETWEEN parts go into the node's properties as they are
                                // named: the tested value in Condition, the low bound in
                                // ThenBranch and the high bound in ElseBranch.
                                TernaryExpression betweenPredicate = new TernaryExpression(RangeFrom(startOffset))
                                {
                                    Condition = predicate,
                                    ThenBranch = firstOperand,
                                    ElseBranch = secondOperand
                                };
                                betweenPredicate.SetNegated(isNegated);
                                predicate = betweenPredicate;
                                break;
                            }
                            case TokenId.Like:
                            {
                                Advance();
                                // The pattern is parsed at level 2, so it can start with NOT and
                                // can include comparisons and further BETWEEN, LIKE or IN
                                // predicates, but it stops before AND. So a LIKE b LIKE c gives a
                                // LIKE (b LIKE c).
                                if (!ParseExpression(2, out secondOperand))
                                {
                                    return false;
                                }
                                // ESCAPE is optional; when it is present, a string must follow,
                                // and escapeCharacterLiteral stays null when it is absent.
                                if (GetLookAheadTokenKind() == TokenId.Escape)
                                {
                                    Advance();
                                    if (!ParseStringOperand(out escapeCharacterLiteral))
                                    {
                                        return false;
                                    }
                                }

                                BinaryPredicateNode likePredicate = new BinaryPredicateNode(RangeFrom(startOffset))
                                {
                                    LeftOperand = predicate,
                                    RightOperand = secondOperand
                                };
                                likePredicate.SetIsNegated(isNegated);
                                likePredicate.Escape = escapeCharacterLiteral;
                                predicate = likePredicate;
                                break;
                            }
                            case TokenId.In:
                            {
                                Advance();
                                if (!TryConsumeToken((TokenId)21))
                                {
                                    return false;
                                }
                                NegatableConditionNode inPredicate = new NegatableConditionNode(RangeFrom(startOffset))
                                {
                                    Left = predicate
                                };
                                inPredicate.SetNegated(isNegated);
                                predicate = inPredicate;
                                predicate.EndOffset = Token.EndOffset;
                                // If the lookahead matches the token sequence of kind 206 or a
                                // pair start, the contents are read as a subquery into Operator;
                                // otherwise they are read as a value list into Operands.
                                if (AheadIsTokenSequence((TokenId)206) || AheadIsPairStart())
                                {
                                    QueryExpressionNode? subquery;

                                    if (!ParseSelectQueryBody(out subquery))
                                    {
                                        return false;
                                    }
                                    inPredicate.Operator = subquery;
                                }
                                else
                                {
                                    bool valueStart;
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
                                            valueStart = true;
                                            break;
                                        default:
                                            valueStart = false;
                                            break;
                                    }
                                    // A value list must start with something that can begin an
                                    // expression; an empty list fails here.
                                    if (valueStart || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart()
                                        || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                                    {
                                        SqlExpression? value;
                                        // Each list item is read by ParseParenthesizedTerm, and
                                        // items are added in source order; a trailing comma fails
                                        // because the next item cannot be parsed.
                                        if (!ParseParenthesizedTerm(out value))
                                        {
                                            return false;
                                        }
                                        inPredicate.Operands.Add(value);
                                        while (GetLookAheadTokenKind() == TokenId.Comma)
                                        {
                                            Advance();
                                            SqlExpression? item;

                                            if (!ParseParenthesizedTerm(out item))
                                            {
                                                return false;
                                            }
                                            inPredicate.Operands.Add(item);
                                        }
                                    }
                                    else
                                    {
                                        return false;
                                    }
                                }
                                // Both the subquery form and the list form must end with a token
                                // of kind 5.
                                if (!TryConsumeToken((TokenId)5))
                                {
                                    return false;
                                }
                                break;
                            }
                            default:
                                return false;
                        }
                    }
                    // current becomes the predicate node, which wraps the earlier operand, so a
                    // later AND sees the whole predicate as its left side.
                    current = predicate;
                    break;
                }
                // AND is the loosest level here. Its right side is parsed at level 2, so it can
                // start with NOT and include predicates and comparisons but stops at the next AND,
                // giving (a AND b) AND c over two passes.
                case 1:
                {
                    BinaryExpression2 conjunction = new BinaryExpression2(RangeFrom(startOffset));
                    conjunction.SetOperatorType(OperatorType.And);
                    conjunction.Left = current;
                    // The AND operator is taken through TryConsumeToken with kind 64, the same
                    // kind that must separate the two BETWEEN bounds.
                    if (!TryConsumeToken((TokenId)64))
                    {
                        return false;
                    }
                    SqlExpression? right;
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
            // After each operator, current's end is moved to Token so the grown node spans
            // everything consumed so far.
            current.EndOffset = Token.EndOffset;
        }

        // Only a successful parse writes result; the end is set once more to cover the last
        // operand read.
        result = current;
        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses a full condition at level 1, which accepts every level including AND; this method has
    /// no OR level.
    /// </summary>
    private bool ParseSearchCondition(out SqlExpression? expression)
    {
        return ParseExpression(1, out expression);
    }


    /// <summary>
    /// Level 2 allows a leading NOT and every operator except AND, so the result stops before an
    /// AND.
    /// </summary>
    private bool ParseNotPredicate(out SqlExpression? expression)
    {
        return ParseExpression(2, out expression);
    }


    /// <summary>
    /// Level 3 gives BETWEEN, LIKE and IN predicates but no leading NOT and no AND.
    /// </summary>
    private bool ParsePredicate(out SqlExpression? expression)
    {
        return ParseExpression(3, out expression);
    }


    /// <summary>
    /// Level 4 gives comparisons and tighter operators and stops before BETWEEN, LIKE, IN, NOT and
    /// AND.
    /// </summary>
    private bool ParseValueExpression(out SqlExpression? expression)
    {
        return ParseExpression(4, out expression);
    }


    /// <summary>
    /// Level 5 gives additive and bitwise operators, multiplicative ones and unary operands, and
    /// stops at any comparison.
    /// </summary>
    private bool ParseBitwiseExpression(out SqlExpression? expression)
    {
        return ParseExpression(5, out expression);
    }


    /// <summary>
    /// Level 6 gives only multiplication, division and modulo over unary operands, and stops at +
    /// or -.
    /// </summary>
    private bool ParseArithmeticExpression(out SqlExpression? expression)
    {
        return ParseExpression(6, out expression);
    }


    /// <summary>
    /// Level 7 gives a single operand with any unary prefix; since no binary operator reaches level
    /// 7, it never consumes one.
    /// </summary>
    private bool ParseUnaryExpression(out SqlExpression? expression)
    {
        return ParseExpression(7, out expression);
    }
}
