/*
 * Checks the structure of a series of Db2 clauses and statements by recursive descent and records
 * each one as a syntax-tree node. Every method creates its node from the range of the token under
 * the cursor, moves forward with Advance and ConsumeToken, and fills properties and lists as the
 * pieces are recognised. Each method returns false at the first token that does not fit, so the
 * out node is always assigned but may be only partly filled, and callers are expected to drop it
 * on failure. Most methods skip their introducing keyword with an unchecked Advance, so a caller
 * must dispatch on that keyword first; ParseTableReference shows this by passing ONLY, OUTER,
 * TABLE and similar tokens through to the method that consumes them. All methods share one token
 * cursor (LookAheadToken, Token, CurrentTokenId), and each sets EndOffset from Token only after
 * every piece it owns has been consumed.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Immutable;

using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
    /// <summary>Verifies the remainder of the ORGANIZE BY clause</summary>
    /// <param name="clause">returns verified ORGANIZE BY clause</param>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the ORGANIZE BY clause is verified, <c>false</c> otherwise</para></returns>
    private bool ParseOrganizeByClause(out OrganizeByClause clause)
    {
        // The node's range begins at ORGANIZE. The following Advance skips that token without
        // checking it, so this method must only be entered when ORGANIZE is the current token.
        clause = new(LookAheadToken.TextRange);
        Advance(); // consume organize
        if (!ConsumeToken(TokenId.By))
        {
            return false;
        }
        // After BY, one of three shapes is accepted: COLUMN; ROW with an optional USING list; or,
        // in the default branch, a dimension list, INSERT TIME or KEY SEQUENCE. Any other token
        // fails.
        switch (CurrentTokenId())
        {
            case TokenId.Column:
                Advance(); // consume column
                clause.SetOrganizeType(OrganizeByType.Column);
                break;
            case TokenId.Row:
                Advance(); // consume row
                clause.SetOrganizeType(OrganizeByType.Row);
                // USING is optional. A plain ORGANIZE BY ROW succeeds with type Row and an empty
                // Columns list.
                if (CurrentTokenId() == TokenId.Using)
                {
                    Advance(); // consume using
                    // DIMENSIONS is an optional word here and is not recorded, so ROW USING ( ...
                    // ) and ROW USING DIMENSIONS ( ... ) give identical nodes.
                    if (CurrentTokenId() == TokenId.Dimensions)
                    {
                        Advance(); // consume dimensions
                    }
                    if (!ConsumeToken(TokenId.OpenParen))
                    {
                        return false;
                    }
                    // At least one group is required. Each comma-separated group comes from
                    // ParseRowSpec and is appended to Columns in source order.
                    if (!ParseRowSpec(out var firstRowSpec))
                    {
                        return false;
                    }
                    clause.Columns.Add(firstRowSpec);
                    // The loop continues only while a comma is current. The first other token ends
                    // the list and must be the closing parenthesis that ConsumeToken checks below.
                    while (CurrentTokenId() == TokenId.Comma)
                    {
                        Advance(); // consume ,
                        if (!ParseRowSpec(out var nextRowSpec))
                        {
                            return false;
                        }
                        clause.Columns.Add(nextRowSpec);
                    }
                    if (!ConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
                break;
            default:
                // The default branch covers every token other than COLUMN and ROW. It first
                // separates a dimension list, which starts with either an open parenthesis or
                // DIMENSIONS, from the keyword forms handled further down.
                var current = CurrentTokenId();
                if (current == TokenId.OpenParen || current == TokenId.Dimensions)
                {
                    // DIMENSIONS is optional, so ORGANIZE BY (a, b) and ORGANIZE BY DIMENSIONS (a,
                    // b) lead to the same Dimensions node.
                    if (CurrentTokenId() == TokenId.Dimensions)
                    {
                        Advance(); // consume dimensions
                    }
                    if (!ConsumeToken(TokenId.OpenParen))
                    {
                        return false;
                    }

                    // The Dimensions type is set only after the open parenthesis has been
                    // consumed. If the parenthesis is missing, the method returns false with no
                    // organize type recorded.
                    clause.SetOrganizeType(OrganizeByType.Dimensions);
                    if (!ParseIdentifier(out var firstDimension))
                    {
                        return false;
                    }
                    // Dimension names are stored in Values, whereas ROW USING stores its groups in
                    // Columns. Code that reads this node must choose the list that matches the
                    // organize type.
                    clause.Values.Add(firstDimension);
                    while (this.CurrentTokenId() == TokenId.Comma)
                    {
                        Advance(); // consume ,
                        if (!ParseIdentifier(out var nextDimension))
                        {
                            return false;
                        }
                        clause.Values.Add(nextDimension);
                    }
                    if (!ConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
                else
                {
                    // Only INSERT TIME and KEY SEQUENCE remain possible here. Each needs both of
                    // its words, and any other token rejects the whole clause.
                    switch (CurrentTokenId())
                    {
                        case TokenId.Insert:
                            Advance(); // consume insert
                            if (!ConsumeToken(TokenId.Time))
                            {
                                return false;
                            }
                            clause.SetOrganizeType(OrganizeByType.InsertTime);
                            break;
                        case TokenId.Key:
                            Advance(); // consume key
                            if (!ConsumeToken(TokenId.Sequence))
                            {
                                return false;
                            }
                            clause.SetOrganizeType(OrganizeByType.KeySequence);
                            // KEY SEQUENCE must be followed by a storage clause. The node produced
                            // for it becomes the clause's Target, and a failure in that call fails
                            // the whole ORGANIZE BY clause.
                            if (!ParseStorageClause(out OverflowClauseNode keySequence))
                            {
                                return false;
                            }
                            clause.Target = keySequence;
                            break;
                        default:
                            return false;
                    }
                }
                break;
        }
        // All branches meet here only on success, so EndOffset always covers the last consumed
        // token of whichever form was parsed.
        clause.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of dimension-block</summary>
    /// <param name="rowSpec">returns verified dimension-block</param>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the dimension-block is verified, <c>false</c> otherwise</para></returns>
    private bool ParseRowSpec(out ColumnListNode rowSpec)
    {
        // The node's range begins at the token under the cursor when the method is entered.
        rowSpec = new(LookAheadToken.TextRange);
        // The current token is skipped without being checked. The method then reads one or more
        // names separated by commas and requires a closing parenthesis. For example, with tokens (
        // a , b ) and the opening parenthesis current, Columns becomes [a, b].
        Advance(); // consume (
        if (!ParseName(out var firstColumn))
        {
            return false;
        }
        rowSpec.Columns.Add(firstColumn);
        // Each comma must be followed by another name. A trailing comma fails because ParseName
        // then sees the closing parenthesis.
        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance(); // consume ,
            if (!ParseName(out var nextColumn))
            {
                return false;
            }
            rowSpec.Columns.Add(nextColumn);
        }
        if (!ConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        // EndOffset is set only after the closing parenthesis has been consumed, so the node's
        // range includes it.
        rowSpec.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of the OUTER table reference</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the OUTER table reference is verified, <c>false</c> otherwise</para></returns>
    private bool ParseCorrelatedTableName(out ClausePair pair)
    {
        // The node's range begins at OUTER. The following Advance skips that keyword unchecked, so
        // ParseTableReference enters this method only when OUTER is current.
        pair = new(LookAheadToken.TextRange);
        Advance(); // consume OUTER
        if (!ParseQualifiedName2(out var tableName))
        {
            return false;
        }
        // The table name always goes into Left. Right stays unset unless a correlation alias
        // follows.
        pair.Left = tableName;
        // An alias is parsed only when AS or a non-reserved word follows the name. Any other token
        // ends the reference at the table name and leaves that token for the caller.
        if (CurrentTokenId() == TokenId.As || IsNonReservedWord())
        {
            if (!ParseAliasWithColumns(out var alias))
            {
                return false;
            }
            pair.Right = alias;
        }
        pair.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of a parameter declaration</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the parameter declaration is verified, <c>false</c> otherwise</para></returns>
    private bool ParseParameterDeclaration(out ArgumentDefinition parameter)
    {
        parameter = new(LookAheadToken.TextRange);
        // A nonzero entry in ParameterModeStartBits for the lookahead token id means a mode
        // keyword is expected. If the entry is nonzero but the token is not IN, OUT or INOUT, the
        // declaration fails. If the entry is zero, no mode is recorded.
        if (ParameterModeStartBits[(int)LookAheadToken.Id] != 0)
        {
            switch (CurrentTokenId())
            {
                case TokenId.In:
                    Advance(); // consume in
                    parameter.SetDeclarationType(ParameterDeclarationType.In);
                    break;
                case TokenId.Out:
                    Advance(); // consume out
                    parameter.SetDeclarationType(ParameterDeclarationType.Out);
                    break;
                case TokenId.Inout:
                    Advance(); // consume inout
                    parameter.SetDeclarationType(ParameterDeclarationType.InOut);
                    break;
                default:
                    return false;
            }
        }
        // The first item after the optional mode is always parsed as a data type, even when it is
        // really the parameter name; the check below sorts out which one it was.
        if (!ParseDataType(out var firstType))
        {
            return false;
        }
        parameter.DataType = firstType;
        // If the first item is not followed by a closing parenthesis, comma or DEFAULT, it was the
        // parameter name. The name is taken from the first parse's LengthSpec and the next item is
        // parsed as the real type. For example, IN p1 INTEGER parses p1 as a type, sees INTEGER
        // next, records p1 as Name and INTEGER as DataType. INTEGER followed by ) stays unnamed.
        if (!LookAheadIn(new[] { TokenId.CloseParen, TokenId.Comma, TokenId.Default }))
        {
            parameter.Name = parameter.DataType.LengthSpec;
            if (!ParseDataType(out var dataType))
            {
                return false;
            }
            parameter.DataType = dataType;
        }
        // The DEFAULT value is parsed as a full OR-level expression and stored in
        // DefaultExpression. Without DEFAULT, that property stays unset.
        if (CurrentTokenId() == TokenId.Default)
        {
            Advance(); // consume default
            if (!ParseOrExpression(out var defaultValue))
            {
                return false;
            }
            parameter.DefaultExpression = defaultValue;
        }
        parameter.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of the IN predicate</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the IN predicate is verified, <c>false</c> otherwise</para></returns>
    private bool ParseInPredicate(out InExpression predicate)
    {
        // The node's range begins at IN. Advance skips IN unchecked, so the caller must have
        // already identified the IN predicate.
        predicate = new(LookAheadToken.TextRange);
        Advance(); // consume IN
        // A token that can start a full select is tried first, so a subquery takes priority over
        // the expression-list form whenever FullSelectStartBits marks the lookahead token.
        if (FullSelectStartBits[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseFullSelect(out var fullSelect))
            {
                return false;
            }
            predicate.Target = fullSelect;
            predicate.SetPatternType(InPatternType.Query);
        }
        else
        {
            // The expression list is entered only when the lookahead can start an expression: it
            // is marked in FirstTokenBitsC, is EXISTS followed by an open parenthesis, is a
            // non-reserved word, or starts a type. Otherwise the predicate fails.
            if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0 || LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart())
            {
                if (!ParseOrExpression(out var firstValue))
                {
                    return false;
                }
                // At least one value is required. Further values separated by commas are appended
                // to Values in order, and the pattern type stays ExpressionList.
                predicate.Values.Add(firstValue);
                predicate.SetPatternType(InPatternType.ExpressionList);
                while (this.CurrentTokenId() == TokenId.Comma)
                {
                    Advance(); // consume ,
                    if (!ParseOrExpression(out var nextValue))
                    {
                        return false;
                    }
                    predicate.Values.Add(nextValue);
                }
                // end while
            }
            else
            {
                return false;
            }
        }
        // A closing parenthesis is required after either form. Whatever remains after the last
        // value or the full select must therefore be that parenthesis.
        if (!ConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        predicate.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of a partition element</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the partition element is verified, <c>false</c> otherwise</para></returns>
    private bool ParseQuantifiedPredicate(out ComplexExpressionNode element)
    {
        // The lookahead token is kept in a local only to seed the node's range, so the element
        // starts at its first token whether or not a PART or PARTITION keyword is present.
        var lookAhead = LookAheadToken;
        element = new(lookAhead.TextRange);
        // The PART or PARTITION prefix is optional. Without it, parsing goes straight to the
        // boundary specification and Source stays unset.
        switch (CurrentTokenId())
        {
            case TokenId.Part:
            case TokenId.Partition:
                // Even after the switch has matched PART or PARTITION, the token must also be
                // marked in PartitionKeywordBits. Otherwise the element fails instead of falling
                // through to the boundary parse.
                if (PartitionKeywordBits[(int)LookAheadToken.Id] != 0)
                {
                    Advance(); // consume PARTITION
                }
                else
                {
                    return false;
                }
                if (!ParseName(out var partitionName))
                {
                    return false;
                }
                element.Source = partitionName;
                break;
        }
        // The boundary specification is mandatory and is stored in Target. Every element must have
        // one, with or without a name.
        if (!ParseBoundarySpec(out var boundary))
        {
            return false;
        }
        element.Target = boundary;
        // A trailing option is looked for only when PartitionOptionStartBits marks the lookahead
        // token. Such an option must then be either EVERY or a storage clause; any other marked
        // token fails the element.
        if (PartitionOptionStartBits[(int)LookAheadToken.Id] != 0)
        {
            if (CurrentTokenId() == TokenId.Every)
            {
                Advance(); // consume EVERY
                // EVERY takes either a parenthesized value with an optional duration unit, or the
                // same value and unit without parentheses. Both forms store the value in Condition
                // and the unit in Alternate, so the resulting node does not record which form was
                // written.
                if (CurrentTokenId() == TokenId.OpenParen)
                {
                    Advance(); // consume (
                    if (!ParseOrExpression(out var everyValue))
                    {
                        return false;
                    }
                    element.Condition = everyValue;
                    // The duration unit is optional and is parsed only when DurationUnitStartBits
                    // marks the lookahead token. Without it, Alternate stays unset and only the
                    // EVERY value is recorded.
                    if (DurationUnitStartBits[(int)LookAheadToken.Id] != 0)
                    {
                        if (!ParseDurationUnit(out var durationUnit))
                        {
                            return false;
                        }
                        element.Alternate = durationUnit;
                    }
                    if (!ConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
                else
                {
                    // Without a parenthesis, the value must pass the same expression-start test
                    // used by the IN predicate. Otherwise EVERY is left without a value and the
                    // element fails.
                    if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0 || LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart())
                    {
                        if (!ParseOrExpression(out var everyValue))
                        {
                            return false;
                        }
                        element.Condition = everyValue;
                        if (DurationUnitStartBits[(int)LookAheadToken.Id] != 0)
                        {
                            if (!ParseDurationUnit(out var durationUnit))
                            {
                                return false;
                            }
                            element.Alternate = durationUnit;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            else
            {
                // In the non-EVERY branch, only a token marked as a storage-clause start is
                // accepted. Its node goes into Fallback.
                if (StorageClauseStartBits[(int)LookAheadToken.Id] != 0)
                {
                    if (!ParseStorageClause(out AstFallbackNode storage))
                    {
                        return false;
                    }
                    element.Fallback = storage;
                }
                else
                {
                    return false;
                }
            }
        }
        element.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of a sort key</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the sort key is verified, <c>false</c> otherwise</para></returns>
    private bool ParseSortKey(out OrderByItem3 sortKey)
    {
        // The sort key's range starts at the first token of its expression.
        sortKey = new(LookAheadToken.TextRange);
        // The key is a full OR-level expression. This method does not read ASC or DESC; any such
        // word is left for the caller.
        if (!ParseOrExpression(out var expression))
        {
            return false;
        }
        sortKey.Expression = expression;
        // The NULLS ordering is optional. Without it, SetNullOrder is never called. With NULLS,
        // one of LAST or FIRST must follow, and any other word fails the key.
        if (CurrentTokenId() == TokenId.Nulls)
        {
            Advance(); // consume NULLS
            switch (CurrentTokenId())
            {
                case TokenId.Last:
                    Advance(); // consume LAST
                    sortKey.SetNullOrder(OrderByNullOrderType.NullsLast);
                    break;
                case TokenId.First:
                    Advance(); // consume First
                    sortKey.SetNullOrder(OrderByNullOrderType.NullsFirst);
                    break;
                default:
                    return false;
            }
        }
        sortKey.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of the PARTITION BY RANGE clause</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the PARTITION BY RANGE clause is verified, <c>false</c> otherwise</para></returns>
    private bool ParseRangeBoundClause(out NamespaceHolderNode rangeClause)
    {
        // The node's range begins at PARTITION. Advance skips it unchecked, after which BY is
        // mandatory.
        rangeClause = new(LookAheadToken.TextRange);
        Advance(); // consume PARTITION
        if (!ConsumeToken(TokenId.By))
        {
            return false;
        }
        // RANGE is optional and not recorded, so PARTITION BY RANGE (...) and PARTITION BY (...)
        // produce the same node.
        if (CurrentTokenId() == TokenId.Range)
        {
            Advance(); // consume RANGE
        }
        // The partition elements themselves come from ParseChildList. Its result becomes the
        // Target of this node, and a failure there fails the whole clause.
        if (!ParseChildList(out var elements))
        {
            return false;
        }
        rangeClause.Target = elements;
        rangeClause.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of "INDEX-IN-OPTION"</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the "INDEX-IN-OPTION" is verified, <c>false</c> otherwise</para></returns>
    private bool ParseStorageClause(out AstFallbackNode storage)
    {
        // Each of the three parts is optional and checked in a fixed order: IN, then INDEX IN,
        // then LONG IN. With none present, the method succeeds with all three slots unset.
        storage = new(LookAheadToken.TextRange);
        // The data space name is stored in First. Because the parts are checked in order, a later
        // IN is not revisited: with INDEX IN y IN x, only Second is set and IN x is left for the
        // caller.
        if (CurrentTokenId() == TokenId.In)
        {
            Advance(); // consume IN
            if (!ParseName(out var dataSpace))
            {
                return false;
            }
            storage.First = dataSpace;
        }
        if (CurrentTokenId() == TokenId.Index)
        {
            Advance(); // consume INDEX
            // After INDEX, the word IN is mandatory. INDEX followed by anything else fails the
            // whole storage clause rather than being left for the caller.
            if (!ConsumeToken(TokenId.In))
            {
                return false;
            }
            if (!ParseName(out var indexSpace))
            {
                return false;
            }
            // The index space goes into Second and, below, the long data space goes into Third.
            // Readers of this node rely on this slot mapping.
            storage.Second = indexSpace;
        }
        if (CurrentTokenId() == TokenId.Long)
        {
            Advance(); // consume LONG
            if (!ConsumeToken(TokenId.In))
            {
                return false;
            }
            if (!ParseName(out var longSpace))
            {
                return false;
            }
            storage.Third = longSpace;
        }
        storage.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Analyze the current path expression</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the current path expression is verified, <c>false</c> otherwise</para></returns>
    private bool ParsePathItem(out PathItem pathItem)
    {
        // The path item's range begins at its first token. The switch decides the path type from
        // that token alone, except that CURRENT needs one more token.
        pathItem = new(LookAheadToken.TextRange);
        switch (CurrentTokenId())
        {
            // SYSTEM must be followed by PATH. SYSTEM alone fails instead of being treated as an
            // identifier.
            case TokenId.System:
                Advance(); // consume SYSTEM
                if (!ConsumeToken(TokenId.Path))
                {
                    return false;
                }
                pathItem.SetPathType(PathItemType.SystemPath);
                break;
            case TokenId.User:
                Advance(); // consume USER
                pathItem.SetPathType(PathItemType.User);
                break;
            // The single token CURRENT_PATH and the two-word CURRENT PATH both give the
            // CurrentPath type, so the node does not record which spelling was used.
            case TokenId.Current_Path:
                Advance(); // consume CURRENT_PATH
                pathItem.SetPathType(PathItemType.CurrentPath);
                break;
            case TokenId.Current:
                Advance(); // consume CURRENT
                // After CURRENT, only PACKAGE PATH or PATH is accepted. Any other word fails the
                // item.
                switch (CurrentTokenId())
                {
                    case TokenId.Package:
                        Advance(); // consume PACKAGE
                        if (!ConsumeToken(TokenId.Path))
                        {
                            return false;
                        }
                        pathItem.SetPathType(PathItemType.CurrentPackagePath);
                        break;
                    case TokenId.Path:
                        Advance(); // consume PATH
                        pathItem.SetPathType(PathItemType.CurrentPath);
                        break;
                    default:
                        return false;
                }
                break;
            // A string literal is read through ParseHostVariable and stored as the PathExpression
            // with type Expression, the same type that an identifier gets.
            case TokenId.StringLiteral:
                if (!ParseHostVariable(out var literal))
                {
                    return false;
                }
                pathItem.PathExpression = literal;
                pathItem.SetPathType(PathItemType.Expression);
                break;
            default:
                // Any other token is accepted as an identifier unless LookAheadIs2 reports
                // Default, in which case the item fails.
                if (!LookAheadIs2(TokenId.Default))
                {
                    if (!ParseIdentifier(out var identifier))
                    {
                        return false;
                    }
                    pathItem.PathExpression = identifier;
                    pathItem.SetPathType(PathItemType.Expression);
                }
                else
                {
                    return false;
                } // end else
                break;
        }
        pathItem.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of PERIOD-CLAUSE</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the PERIOD-CLAUSE is verified, <c>false</c> otherwise</para></returns>
    private bool ParsePeriodDefinition(out PeriodDefinitionNode period)
    {
        // The node's range begins at PERIOD. The unchecked Advance requires the caller to have
        // matched PERIOD already.
        period = new(LookAheadToken.TextRange);
        Advance(); // consume PERIOD
        // The period name must be BUSINESS_TIME or SYSTEM_TIME. Any other name fails before the
        // column list is read.
        switch (CurrentTokenId())
        {
            case TokenId.Business_Time:
                Advance(); // consume BUSINESS_TIME
                period.SetPeriodDefinitionType(PeriodDefinitionType.BusinessTime);
                break;
            case TokenId.System_Time:
                Advance(); // consume SYSTEM_TIME
                period.SetPeriodDefinitionType(PeriodDefinitionType.SystemTime);
                break;
            default:
                return false;
        }
        if (!ConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        // The parenthesized list needs at least one column. It accepts any number of columns, and
        // every name is appended to Columns in source order.
        if (!ParseName(out var firstColumn))
        {
            return false;
        }
        period.Columns.Add(firstColumn);
        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance(); // consume ,
            if (!ParseName(out var nextColumn))
            {
                return false;
            }
            period.Columns.Add(nextColumn);
        }
        if (!ConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        period.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of PERIOD-SPECIFICATION</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the PERIOD-SPECIFICATION is verified, <c>false</c> otherwise</para></returns>
    private bool ParsePeriodSpecification(out PeriodSpecification specification)
    {
        // The node's range begins at FOR. Advance skips it unchecked, and the period name must
        // follow directly.
        specification = new(LookAheadToken.TextRange);
        Advance(); // consume FOR
        switch (CurrentTokenId())
        {
            case TokenId.Business_Time:
                Advance(); // consume BUSINESS_TIME
                specification.SetTimeKind(PeriodSpecificationTime.BusinessTime);
                break;
            case TokenId.System_Time:
                Advance(); // consume SYSTEM_TIME
                specification.SetTimeKind(PeriodSpecificationTime.SystemTime);
                break;
            default:
                return false;
        }
        // Three range forms follow, and each stores its operands in different properties: AS OF
        // fills StartTime; FROM ... TO fills Interval and Precision; BETWEEN ... AND fills EndTime
        // and Offset. Code that reads the node must pick the properties that match the period
        // kind.
        switch (CurrentTokenId())
        {
            case TokenId.As:
                Advance(); // consume AS
                if (!ConsumeToken(TokenId.Of))
                {
                    return false;
                }
                // The AS OF kind is recorded before its operand is parsed, so on failure the node
                // already carries the kind but no StartTime.
                specification.SetPeriodKind(PeriodSpecificationType.AsOf);
                if (!ParseOrExpression(out var asOfValue))
                {
                    return false;
                }
                specification.StartTime = asOfValue;
                break;
            case TokenId.From:
                Advance(); // consume FROM
                specification.SetPeriodKind(PeriodSpecificationType.FromTo);
                if (!ParseOrExpression(out var fromValue))
                {
                    return false;
                }
                specification.Interval = fromValue;
                if (!ConsumeToken(TokenId.To))
                {
                    return false;
                }
                // The TO operand is a full OR-level expression. For example, FROM a TO b stores a
                // in Interval and b in Precision.
                if (!ParseOrExpression(out var toValue))
                {
                    return false;
                }
                specification.Precision = toValue;
                break;
            case TokenId.Between:
                Advance(); // consume BETWEEN
                specification.SetPeriodKind(PeriodSpecificationType.Between);
                // The BETWEEN bounds use ParseAdditiveExpression rather than ParseOrExpression.
                // The AND between the bounds must still be current afterwards for ConsumeToken to
                // accept it.
                if (!ParseAdditiveExpression(out var betweenValue))
                {
                    return false;
                }
                specification.EndTime = betweenValue;
                if (!ConsumeToken(TokenId.And))
                {
                    return false;
                }
                if (!ParseAdditiveExpression(out var andValue))
                {
                    return false;
                }
                specification.Offset = andValue;
                break;
            default:
                return false;
        }
        specification.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of PREPARE-STATEMENT</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the PREPARE-STATEMENT is verified, <c>false</c> otherwise</para></returns>
    private bool ParseDataImportClause(out PrepareStatement statement)
    {
        // The node's range begins at PREPARE. The statement name is required and is parsed as an
        // identifier.
        statement = new(LookAheadToken.TextRange);
        Advance(); // consume PREPARE
        if (!ParseIdentifier(out var name))
        {
            return false;
        }
        statement.Name = name;
        // The INTO target is optional. It is parsed as a qualified name and stored in DataType.
        if (CurrentTokenId() == TokenId.Into)
        {
            Advance(); // consume INTO
            if (!ParseQualifiedName(out var into))
            {
                return false;
            }
            statement.DataType = into;
        }
        // FROM is optional and not recorded, so PREPARE s FROM x and PREPARE s x produce the same
        // node with x in Value.
        if (CurrentTokenId() == TokenId.From)
        {
            Advance(); // consume FROM
        }
        if (!ParseOrExpression(out var source))
        {
            return false;
        }
        statement.Value = source;
        // The ATTRIBUTES expression is optional and stored in Fallback. It is parsed only after
        // the source expression.
        if (CurrentTokenId() == TokenId.Attributes)
        {
            Advance(); // consume ATTRIBUTES
            if (!ParseOrExpression(out var attributes))
            {
                return false;
            }
            statement.Fallback = attributes;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of a table reference</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the table reference is verified, <c>false</c> otherwise</para></returns>
    private bool ParseTableReference(out TableReferenceNode3 reference)
    {
        // The reference's range begins at its first token. Each branch below hands that token to a
        // specialised parser that consumes it itself, which is why there is no Advance in this
        // method.
        reference = new(LookAheadToken.TextRange);

        // Dispatch order matters: ONLY, OUTER, an open parenthesis or LATERAL, data-change starts,
        // TABLE, UNNEST, EXTERNAL, special keywords, and finally table-name starts. A token that
        // matches an earlier test never reaches a later one.
        switch (CurrentTokenId())
        {
            case TokenId.Only:
                if (!ParseTableAlias(out var onlyTable))
                {
                    return false;
                }
                reference.OnlyTable = onlyTable;
                reference.SetReferenceType(TableReferenceType.OnlyTable);
                break;
            case TokenId.Outer:
                if (!ParseCorrelatedTableName(out var outerTable))
                {
                    return false;
                }
                // Each form stores its node in its own property (here Partitions for OUTER)
                // alongside a matching reference type. Code that reads this node must use the type
                // to know which property is filled.
                reference.Partitions = outerTable;
                reference.SetReferenceType(TableReferenceType.OuterTable);
                break;
            default:
                var current = CurrentTokenId();
                if (current == TokenId.OpenParen || current == TokenId.Lateral)
                {
                    if (!ParseLateralTable(out var nestedTable))
                    {
                        return false;
                    }
                    reference.DerivedTable = nestedTable;
                    reference.SetReferenceType(TableReferenceType.NestedTable);
                }
                else
                {
                    // This check runs before the TABLE, UNNEST and EXTERNAL cases. Any token
                    // marked in DataChangeTableStartBits is therefore parsed as a data-change
                    // table even if one of those cases would also match.
                    if (DataChangeTableStartBits[(int)LookAheadToken.Id] != 0)
                    {
                        if (!ParseDataChangeTableReference(out var dataChangeTable))
                        {
                            return false;
                        }
                        reference.Hints = dataChangeTable;
                        reference.SetReferenceType(TableReferenceType.DataChangeTable);
                    } // end if
                    else
                    {
                        switch (CurrentTokenId())
                        {
                            case TokenId.Table:
                                if (!ParseUnnestClause(out var tableFunction))
                                {
                                    return false;
                                }
                                reference.TableFunction = tableFunction;
                                reference.SetReferenceType(TableReferenceType.TableFunction);
                                break;
                            case TokenId.Unnest:
                                if (!ParseRelationTarget(out var collectionTable))
                                {
                                    return false;
                                }
                                reference.Sampling = collectionTable;
                                reference.SetReferenceType(TableReferenceType.CollectionDerivedTable);
                                break;
                            case TokenId.External:
                                if (!ParseExternalTableReference(out var externalTable))
                                {
                                    return false;
                                }
                                reference.Wrapper = externalTable;
                                reference.SetReferenceType(TableReferenceType.ExternalTable);
                                break;
                            default:
                                // The special-keyword test comes before the table-name test, so a
                                // token that passes both becomes an AnalyzeTable reference rather
                                // than a single table name.
                                if (IsSpecialKeyword())
                                {
                                    if (!ParseAnalyzeTableClause(out var analyzeTable))
                                    {
                                        return false;
                                    }
                                    reference.Pivot = analyzeTable;
                                    reference.SetReferenceType(TableReferenceType.AnalyzeTable);
                                } // end if
                                else
                                {
                                    // The last fallback is a plain table name, accepted only when
                                    // TableNameStartBits marks the lookahead token. This call goes
                                    // to a different ParseTableReference overload that fills a
                                    // ColumnConstraintDefinition.
                                    if (TableNameStartBits[(int)LookAheadToken.Id] != 0)
                                    {
                                        if (!ParseTableReference(out ColumnConstraintDefinition singleName))
                                        {
                                            return false;
                                        }
                                        reference.SingleName = singleName;
                                        reference.SetReferenceType(TableReferenceType.SingleName);
                                    } // end if
                                    else
                                    {
                                        // A token that passes none of the tests fails the
                                        // reference and leaves the reference type unset.
                                        return false;
                                    }
                                }
                                break;
                        } // end switch
                    }
                }
                break;
        }
        reference.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verifies a routine designator</summary>
    /// <param name="designator">returns verified routine designator</param>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the routine designator is verified, <c>false</c> otherwise</para></returns>
    private bool ParseProcedureDesignator(out ProcedureDesignatorNode designator)
    {
        // The node's range begins at PROCEDURE or SPECIFIC. Either keyword decides the designator
        // type, and any other token fails immediately.
        designator = new(LookAheadToken.TextRange);
        switch (CurrentTokenId())
        {
            case TokenId.Procedure:
                Advance(); // consume PROCEDURE
                designator.SetDesignatorType(ProcedureDesignatorType.StandardProcedure);
                if (!ParseQualifiedName(out var procedureName))
                {
                    return false;
                }
                // For a PROCEDURE designator, the qualified name is stored in Owner. The SPECIFIC
                // form stores its name in Name instead.
                designator.Owner = procedureName;
                // The argument type list is optional, but once an open parenthesis is present at
                // least one data type is required. Empty parentheses () therefore fail.
                if (CurrentTokenId() == TokenId.OpenParen)
                {
                    Advance(); // consume (
                    if (!ParseDataType(out var firstArgument))
                    {
                        return false;
                    }
                    designator.Arguments.Add(firstArgument);
                    // Each type in the argument list is appended to Arguments in order, so its
                    // position matches the parameter position it describes.
                    while (CurrentTokenId() == TokenId.Comma)
                    {
                        Advance(); // consume ,
                        if (!ParseDataType(out var nextArgument))
                        {
                            return false;
                        }
                        designator.Arguments.Add(nextArgument);
                    }
                    // end while
                    if (!ConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
                break;
            case TokenId.Specific:
                Advance(); // consume SPECIFIC
                // SPECIFIC must be followed by PROCEDURE. SPECIFIC FUNCTION or a bare SPECIFIC
                // name fails here.
                if (!ConsumeToken(TokenId.Procedure))
                {
                    return false;
                }
                designator.SetDesignatorType(ProcedureDesignatorType.SpecificProcedure);
                if (!ParseQualifiedName(out var specificName))
                {
                    return false;
                }
                designator.Name = specificName;
                break;
            default:
                return false;
        }
        designator.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verifies the FOR FETCH ONLY / FOR READ ONLY clause</summary>
    /// <param name="readOnlyClause">returns verified read-only clause</param>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the read-only clause is verified, <c>false</c> otherwise</para></returns>
    private bool ParseReadOnlyClause(out ReadOnlyClauseNode readOnlyClause)
    {
        // The node's range begins at FOR. The caller must have decided that this FOR starts a
        // read-only clause, because Advance skips FOR unchecked.
        readOnlyClause = new(LookAheadToken.TextRange);
        Advance(); // consume FOR
        switch (CurrentTokenId())
        {
            case TokenId.Fetch:
                Advance(); // consume FETCH
                readOnlyClause.SetReadOnlyClause(ReadOnlyClauseType.ForFetchOnly);
                break;
            case TokenId.Read:
                Advance(); // consume READ
                readOnlyClause.SetReadOnlyClause(ReadOnlyClauseType.ForReadOnly);
                break;
            default:
                return false;
        }
        // Both variants must end with ONLY. FOR FETCH or FOR READ followed by anything else fails
        // after the clause type has already been recorded.
        if (!ConsumeToken(TokenId.Only))
        {
            return false;
        }
        readOnlyClause.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verifies the REFERENCES-clause</summary>
    /// <param name="references">returns verified REFERENCES clause</param>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the REFERENCES clause is verified, <c>false</c> otherwise</para></returns>
    private bool ParseReferencesClause(out ReferenceConstraint references)
    {
        // The node's range begins at REFERENCES. The parent table name is mandatory and stored in
        // ReferencedTable.
        references = new(LookAheadToken.TextRange);
        Advance(); // consume REFERENCES
        if (!ParseQualifiedName2(out var tableName))
        {
            return false;
        }
        references.ReferencedTable = tableName;

        // The column list is optional. When it is present, it needs at least one identifier and a
        // closing parenthesis.
        if (CurrentTokenId() == TokenId.OpenParen)
        {
            Advance(); // consume (
            if (!ParseIdentifier(out var firstColumn))
            {
                return false;
            }
            references.Columns.Add(firstColumn);
            while (CurrentTokenId() == TokenId.Comma)
            {
                Advance(); // consume ,
                if (!ParseIdentifier(out var nextColumn))
                {
                    return false;
                }
                references.Columns.Add(nextColumn);
            }
            if (!ConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        // Both actions default to NotSpecified before any ON clause is read, so a clause without
        // ON rules still carries defined values.
        references.SetOnDeleteAction(ReferencesActionType.NotSpecified);
        references.SetOnUpdateAction(ReferencesActionType.NotSpecified);
        // ON DELETE and ON UPDATE may appear any number of times and in any order, and a repeat
        // overwrites the earlier setting. For example, ON UPDATE RESTRICT ON DELETE CASCADE ON
        // DELETE NO ACTION ends with update Restrict and delete NoAction.
        while (CurrentTokenId() == TokenId.On)
        {
            Advance(); // consume ON
            switch (CurrentTokenId())
            {
                case TokenId.Delete:
                    Advance(); // consume DELETE
                    switch (CurrentTokenId())
                    {
                        case TokenId.Cascade:
                            Advance(); // consume CASCADE
                            references.SetOnDeleteAction(ReferencesActionType.Cascade);
                            break;
                        case TokenId.Set:
                            Advance(); // consume SET
                            if (!ConsumeToken(TokenId.Null))
                            {
                                return false;
                            }
                            references.SetOnDeleteAction(ReferencesActionType.SetNull);
                            break;
                        case TokenId.No:
                            Advance(); // consume NO
                            if (!ConsumeToken(TokenId.Action))
                            {
                                return false;
                            }
                            references.SetOnDeleteAction(ReferencesActionType.NoAction);
                            break;
                        case TokenId.Restrict:
                            Advance(); // consume RESTRICT
                            references.SetOnDeleteAction(ReferencesActionType.Restrict);
                            break;
                        default:
                            return false;
                    }
                    break;
                case TokenId.Update:
                    Advance(); // consume UPDATE
                    // ON UPDATE accepts only NO ACTION and RESTRICT. CASCADE or SET NULL after
                    // UPDATE fails the whole clause.
                    switch (CurrentTokenId())
                    {
                        case TokenId.No:
                            Advance(); // consume NO
                            if (!ConsumeToken(TokenId.Action))
                            {
                                return false;
                            }
                            references.SetOnUpdateAction(ReferencesActionType.NoAction);
                            break;
                        case TokenId.Restrict:
                            Advance(); // consume RESTRICT
                            references.SetOnUpdateAction(ReferencesActionType.Restrict);
                            break;
                        default:
                            return false;
                    }
                    break;
                // After ON, only DELETE or UPDATE may follow. Any other word makes the clause
                // fail.
                default:
                    return false;
            }
        }
        references.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verified the action parameter in a RELEASE statement</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the action parameter in a RELEASE statement is verified, <c>false</c> otherwise</para></returns>
    private bool ParseReleaseStatement(out ReleaseStatement release)
    {
        // The node's range begins at RELEASE. The word after it decides the release kind.
        release = new(LookAheadToken.TextRange);
        Advance(); // consume RELEASE

        switch (CurrentTokenId())
        {
            case TokenId.Savepoint:
            case TokenId.To:
                // Both SAVEPOINT and TO enter this case. TO is optional, but SAVEPOINT must follow
                // it, so RELEASE TO SAVEPOINT s and RELEASE SAVEPOINT s give the same node.
                if (CurrentTokenId() == TokenId.To)
                {
                    Advance(); // consume TO
                }
                if (!ConsumeToken(TokenId.Savepoint))
                {
                    return false;
                }
                release.SetReleaseKind(ReleaseKind.Savepoint);
                if (!ParseQualifiedName(out var savepointName))
                {
                    return false;
                }
                release.Target = savepointName;
                break;
            case TokenId.All:
                Advance(); // consume ALL
                release.SetReleaseKind(ReleaseKind.All);
                // SQL after ALL is optional. When present, it sets the forced flag; without it the
                // flag is never set.
                if (this.CurrentTokenId() == TokenId.Sql)
                {
                    Advance(); // consume SQL
                    release.SetForced(true);
                }
                break;
            case TokenId.Current:
                Advance(); // consume CURRENT
                release.SetReleaseKind(ReleaseKind.Current);
                break;
            default:
                // Any other non-reserved word is taken as a connection name and stored in Target.
                // This is the same property used for a savepoint name, so the release kind tells
                // the two apart.
                if (IsNonReservedWord())
                {
                    if (!ParseQualifiedName(out var connectionName))
                    {
                        return false;
                    }
                    release.Target = connectionName;
                    release.SetReleaseKind(ReleaseKind.Connection);
                }
                else
                {
                    return false;
                }
                break;
        }
        release.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verify rename statement specification</summary>
    /// <param name="rename">returns verified rename statement specification</param>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the rename statement specification is verified, <c>false</c> otherwise</para></returns>
    private bool ParseRenameStatement(out RenameStatement rename)
    {
        // The node's range begins at RENAME. The object-kind keyword that follows is optional.
        rename = new(LookAheadToken.TextRange);
        Advance(); // consume RENAME
        switch (CurrentTokenId())
        {
            case TokenId.Index:
                Advance(); // consume INDEX
                rename.SetObjectKind(RenameObjectKind.Index);
                if (!ParseQualifiedName(out var indexName))
                {
                    return false;
                }
                rename.OldName = indexName;
                break;
            case TokenId.Stogroup:
                Advance(); // consume STOGROUP
                rename.SetObjectKind(RenameObjectKind.Stogroup);
                if (!ParseQualifiedName(out var stogroupName))
                {
                    return false;
                }
                rename.OldName = stogroupName;
                break;
            case TokenId.Table:
                Advance(); // consume TABLE
                rename.SetObjectKind(RenameObjectKind.Table);
                if (!ParseQualifiedName(out var tableName))
                {
                    return false;
                }
                rename.OldName = tableName;
                break;
            case TokenId.Tablespace:
                Advance(); // consume TABLESPACE
                rename.SetObjectKind(RenameObjectKind.Tablespace);
                if (!ParseQualifiedName(out var tablespaceName))
                {
                    return false;
                }
                rename.OldName = tablespaceName;
                break;
            // Without an object-kind keyword, a non-reserved word starts the old name and
            // SetObjectKind is never called, so the node carries no kind.
            default:
                if (IsNonReservedWord())
                {
                    if (!ParseQualifiedName(out var objectName))
                    {
                        return false;
                    }
                    rename.OldName = objectName;
                } // end if
                else
                {
                    return false;
                } // end else
                break;
        }
        // TO is mandatory for every form. The new name is parsed with ParseIdentifier, not
        // ParseQualifiedName, so it cannot carry a qualifier in the way the old name can.
        if (!ConsumeToken(TokenId.To))
        {
            return false;
        }
        if (!ParseIdentifier(out var newName))
        {
            return false;
        }
        rename.NewName = newName;
        rename.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of a RETURN statement</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the RETURN statement is verified, <c>false</c> otherwise</para></returns>
    private bool ParseExpressionSource(out ReturnStatementNode2 statement)
    {
        // The node's range begins at RETURN. The value after it is optional.
        statement = new(LookAheadToken.TextRange);
        Advance(); // consume RETURN
        // Nothing is parsed unless the next token can start a query (SELECT, VALUES or WITH) or an
        // expression. A bare RETURN succeeds with both Body and ReturnValue unset.
        if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0 || LookAheadIn(new[] { TokenId.Select, TokenId.Values, TokenId.With }) || LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart())
        {
            // The query check runs first, so SELECT, VALUES and WITH always lead to
            // ParseExpressionStatement and fill Body rather than ReturnValue.
            if (LookAheadIn(new[] { TokenId.Select, TokenId.Values, TokenId.With }))
            {
                if (!ParseExpressionStatement(out var fullSelect))
                {
                    return false;
                }
                statement.Body = fullSelect;
            }
            else
            {
                if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0 || LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart())
                {
                    // The scalar form fills ReturnValue with an OR-level expression. Only one of
                    // Body and ReturnValue is ever set by a single parse.
                    if (!ParseOrExpression(out var returnValue))
                    {
                        return false;
                    }
                    statement.ReturnValue = returnValue;
                }
                else
                {
                    return false;
                }
            }  // end if
        } // end if
        statement.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verifies the ROLLBACK TO SAVEPOINT statement</summary>
    /// <param name="rollback">returns verified ROLLBACK TO SAVEPOINT statement</param>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the ROLLBACK TO SAVEPOINT statement is verified, <c>false</c> otherwise</para></returns>
    private bool ParseRollbackStatement(out RollbackTranStatement rollback)
    {
        // The node's range begins at ROLLBACK. WORK is optional and not recorded.
        rollback = new(LookAheadToken.TextRange);
        Advance(); // consume ROLLBACK
        if (CurrentTokenId() == TokenId.Work)
        {
            Advance(); // consume WORK
        }
        // Without TO, the statement succeeds as a plain rollback and the savepoint flag stays
        // unset.
        if (CurrentTokenId() == TokenId.To)
        {
            Advance(); // consume TO
            if (!ConsumeToken(TokenId.Savepoint))
            {
                return false;
            }
            // The flag is set once TO SAVEPOINT has been seen. The name after it is optional and
            // is parsed only when a non-reserved word follows.
            rollback.SetSavepointFlag(true);
            if (IsNonReservedWord())
            {
                if (!ParseIdentifier(out var savepointName))
                {
                    return false;
                }
                rollback.Savepoint = savepointName;
            }
        }
        rollback.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of a parenthesized option list</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the parenthesized option list is verified, <c>false</c> otherwise</para></returns>
    private bool ParseConnectStatement(out TableReferenceNode options)
    {
        // The node's range begins at the current token. Advance skips that token unchecked before
        // the first expression is read.
        options = new(LookAheadToken.TextRange);
        Advance(); // consume (
        if (!ParseNegatableExpression(out var first))
        {
            return false;
        }
        // The first item is a negatable expression stored in Left. The key list after a comma is
        // optional and goes into Right.
        options.Left = first;
        if (CurrentTokenId() == TokenId.Comma)
        {
            // This Advance consumes the comma, so ParseKeyList starts at the first key.
            Advance();
            if (!ParseKeyList(out var keyList))
            {
                return false;
            }
            options.Right = keyList;
        }
        // A closing parenthesis is required whether or not a key list was present.
        if (!ConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        options.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verification of a SET clause</summary>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the SET clause is verified, <c>false</c> otherwise</para></returns>
    private bool ParseAssignmentClause(out ExpressionHolder3 assignment)
    {
        // The node's range begins at SET. CURRENT is mandatory after it, and a single name then
        // becomes Value.
        assignment = new(LookAheadToken.TextRange);
        Advance(); // consume SET
        if (!ConsumeToken(TokenId.Current))
        {
            return false;
        }
        if (!ParseName(out var value))
        {
            return false;
        }
        assignment.Value = value;
        assignment.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>Verifies a comma-separated item list</summary>
    /// <param name="itemList">returns verified item list</param>
    /// <returns> Returns a <see cref="bool"/> value
    /// <para>
    /// Returns <c>true</c> when the item list is verified, <c>false</c> otherwise</para></returns>
    private bool ParseItemList(out SelectListNode itemList)
    {
        // The list's range begins at its first item. At least one item with an optional alias is
        // required.
        itemList = new(LookAheadToken.TextRange);
        if (!ParseExpressionWithAlias(out var firstItem))
        {
            return false;
        }
        itemList.Items.Add(firstItem);
        // Items are added in source order while commas follow. No closing token is checked, so the
        // list ends at the first token that is not a comma and leaves that token for the caller.
        while (this.CurrentTokenId() == TokenId.Comma)
        {
            Advance(); // consume ,
            if (!ParseExpressionWithAlias(out var nextItem))
            {
                return false;
            }
            itemList.Items.Add(nextItem);
        }
        // end while
        itemList.EndOffset = Token.EndOffset;
        return true;
    }
} // end class
