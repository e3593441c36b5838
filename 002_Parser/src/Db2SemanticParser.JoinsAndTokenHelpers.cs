/*
 * Reads DB2 table-definition and query syntax from a token stream into AST nodes, using
 * recursive-descent methods on one partial parser class. Each Parse method creates its node at the
 * look-ahead token's text range and consumes tokens through Advance or ConsumeToken. It hands
 * sub-clauses to other Parse methods and returns false at the first mismatch; on success it sets
 * EndOffset from Token, the last consumed token. All methods share the parser's position
 * (LookAheadToken, Token, Offset), so they must be called in grammar order, and a false return
 * leaves the position wherever the mismatch was met. Dispatch relies on byte tables indexed by
 * token id (TableConstraintStartBits, AliasStartBits, JoinStartBits, TableSpaceStartBits) and on
 * small helpers at the end that test the current or following tokens without consuming them.
 */
using System;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

using Util;


// ReSharper disable CheckNamespace
#pragma warning disable 219
#pragma warning disable 8600, 8618, 8625
#pragma warning disable 8602, 8604, 8612
#pragma warning disable 164, 472, 485
#pragma warning disable CA1822


internal sealed partial class Db2SemanticParser : BaseSemantic
{
    /// <summary>
    /// Picks one of three element kinds from the look-ahead token, checked in this order: a nonzero
    /// TableConstraintStartBits entry gives a table constraint, PERIOD followed by SYSTEM_TIME or
    /// BUSINESS_TIME gives a period definition, and a token accepted by IsNonReservedWord gives a
    /// column. A token that passes more than one test takes the earliest branch. The kind is stored
    /// with SetItemType, and only the matching field (ConstraintItem, ExtraItem or ColumnItem) is
    /// filled.
    /// </summary>
    private  bool ParseTableElement(out Db2CreateTableItem a)
    {
        // The node starts at the first token's range; EndOffset is written only after a branch
        // succeeds, so on failure the caller gets a node whose end was never set.
        a = new Db2CreateTableItem(LookAheadToken.TextRange);

        if (TableConstraintStartBits[LookAheadToken.Id] != 0)
        {
            if (!ParseTableConstraint(out TableConstraintNode2 tableConstraintClause))
            {
                return false;
            }

            a.ConstraintItem = tableConstraintClause;
            a.SetItemType(TableItemType.TableConstraint);
        }
        else if (CurrentTokenId() == TokenId.Period && NextTokenIn([TokenId.System_Time, TokenId.Business_Time])) // PERIOD (SYSTEM_TIME | BUSINESS_TIME)
        {
            // NextTokenIn only peeks at the token after PERIOD, so a PERIOD not followed by one of
            // those two keywords is not consumed and falls through to the column test.
            if (!ParsePeriodDefinition(out PeriodDefinitionNode periodDefinition))
            {
                return false;
            }

            a.ExtraItem = periodDefinition;
            a.SetItemType(TableItemType.Period);
        }
        else if (IsNonReservedWord()) // column definition
        {
            // Reached for an identifier, '*' or any token id from 560 to 735; the column body is
            // read by ParseNicknameDefinition.
            if (!ParseNicknameDefinition(out ColumnDefinitionNode8 columnDefinition))
            {
                return false;
            }

            a.ColumnItem = columnDefinition;
            a.SetItemType(TableItemType.Column);
        }
        else
        {
            // Nothing has been consumed on this path, so the caller can still try another
            // production at the same position.
            return false;
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a qualified table name and then an optional correlation name. For example, "T1 AS X"
    /// gives TableName T1 and Alias X, and "T1 X" gives the same tree when X's token id is marked
    /// in AliasStartBits.
    /// </summary>
    private  bool ParseFromItem(out TableNameAliasNode a)
    {
        a = new TableNameAliasNode(LookAheadToken.TextRange);

        if (!ParseQualifiedName2(out QualifiedName2 tableName))
        {
            return false;
        }

        a.TableName = tableName;

        // The alias is attempted only when AliasStartBits marks the look-ahead token; otherwise
        // nothing more is consumed and Alias stays unset.
        if (AliasStartBits[LookAheadToken.Id] != 0)
        {
            if (CurrentTokenId() == TokenId.As)
            {
                // AS is optional, but once it is consumed a name must follow, or the whole item
                // fails with AS already used up.
                Advance();
            }

            if (!ParseName(out IdentifierExpression correlation))
            {
                return false;
            }

            a.Alias = correlation;
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a name followed directly by an expression, with no '=' or other token between them, as
    /// in an OPTIONS entry such as "name 'value'".
    /// </summary>
    private bool ParseSetClause(out NamedExpression a)
    {
        a = new NamedExpression(LookAheadToken.TextRange);

        if (!ParseName(out IdentifierExpression optionName))
        {
            return false;
        }

        a.Name = optionName;

        // ParseOrExpression is the entry point for full expressions throughout these methods, so
        // the value may be any expression, not only a literal.
        if (!ParseOrExpression(out Expression expression))
        {
            return false;
        }

        a.Value = expression;
        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// The caller must be positioned on OPTIONS, because the first token is skipped without a
    /// check. A parenthesized, comma-separated list of at least one set clause follows; "OPTIONS
    /// ()" fails because ParseSetClause then needs a name where ')' stands.
    /// </summary>
    private  bool ParseTableOptions(out ItemListNode4 a)
    {
        a = new ItemListNode4(LookAheadToken.TextRange); // OPTIONS

        Advance(); // OPTIONS

        if (!ConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseSetClause(out NamedExpression firstOptionsItem))
        {
            return false;
        }

        a.Items.Add(firstOptionsItem);

        // Each comma commits to another clause, so a comma followed directly by ')' makes the list
        // fail.
        while (LookAheadToken.Id == (short)TokenId.Comma)
        {
            Advance();

            if (!ParseSetClause(out NamedExpression optionsItem))
            {
                return false;
            }

            a.Items.Add(optionsItem);
        }

        // The closing parenthesis is required; a missing one returns false after all items have
        // been added to a.Items.
        if (!ConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Builds a left-deep join tree: it reads one table reference, then loops while JoinStartBits
    /// marks the look-ahead token, and each pass wraps the tree built so far as the left side. For
    /// example, "A JOIN B ON c1 LEFT JOIN C ON c2" gives LeftOuter(Inner(A, B, c1), C, c2). ON is
    /// optional after every kind except CROSS, which never reads one.
    /// </summary>
    private  bool ParseJoinedTable(out TableReferenceNode3 a)
    {
        // Holds the current ON condition; it is reset to null after each join so one join's
        // condition is never carried into the next join that has no ON.
        Expression statement = null;
        TokenId    tokenId;

        // This placeholder is what the caller receives only if the first table reference fails; on
        // success it is replaced by that reference.
        a = new TableReferenceNode3(LookAheadToken.TextRange);

        if (!ParseTableReference(out TableReferenceNode3 tableReference))
        {
            return false;
        }

        a = tableReference;

        // The loop ends at the first token not marked in JoinStartBits, so a join chain needs no
        // closing token.
        while (JoinStartBits[LookAheadToken.Id] != 0)
        {
            switch (tokenId = CurrentTokenId())
            {
                // cross join
                case TokenId.Cross:
                {
                    Advance();
                    
                    // cross

                    if (!ConsumeToken(TokenId.Join))
                    {
                        return false;
                    }

                    if (!ParseTableReference(out tableReference))
                    {
                        return false;
                    }

                    // CROSS JOIN gets a null condition; a following ON is not read here and stays
                    // for the caller.
                    a = MakeJoinedTable(a, tableReference, TableJoinType.Cross, null);
                    statement = null;

                    break;
                }

                // inner join
                case TokenId.Inner:
                {
                    Advance();
                    
                    // inner

                    if (!ConsumeToken(TokenId.Join))
                    {
                        return false;
                    }

                    // inner join

                    if (!ParseTableReference(out tableReference))
                    {
                        return false;
                    }

                    if (LookAheadToken.Id == (short)TokenId.On)
                    {
                        Advance();
                        
                        if (!ParseOrExpression(out statement))
                        {
                            return false;
                        }
                    }

                    // Inner and plain JOIN both produce TableJoinType.Inner, so the tree does not
                    // record whether INNER was written.
                    a = MakeJoinedTable(a, tableReference, TableJoinType.Inner, statement);
                    statement = null;

                    break;
                }

                // left (outer) join
                case TokenId.Left:
                {
                    Advance();

                    // OUTER is optional after LEFT, RIGHT and FULL, so "LEFT JOIN" and "LEFT OUTER
                    // JOIN" give the same tree.
                    if (LookAheadToken.Id == (short)TokenId.Outer)
                    {
                        Advance();
                    }

                    if (!ConsumeToken(TokenId.Join))
                    {
                        return false;
                    }

                    if (!ParseTableReference(out tableReference))
                    {
                        return false;
                    }

                    if (LookAheadToken.Id == (short)TokenId.On)
                    {
                        Advance();
                        
                        if (!ParseOrExpression(out statement))
                        {
                            return false;
                        }
                    }

                    a = MakeJoinedTable(a, tableReference, TableJoinType.LeftOuter, statement);
                    statement = null;

                    break;
                }

                // right (outer) join
                case TokenId.Right:
                {
                    Advance();

                    if (LookAheadToken.Id == (short)TokenId.Outer)
                    {
                        Advance();
                    }

                    if (!ConsumeToken(TokenId.Join))
                    {
                        return false;
                    }

                    if (!ParseTableReference(out tableReference))
                    {
                        return false;
                    }

                    if (LookAheadToken.Id == (short)TokenId.On)
                    {
                        Advance();
                        
                        if (!ParseOrExpression(out statement))
                        {
                            return false;
                        }
                    }

                    a = MakeJoinedTable(a, tableReference, TableJoinType.RightOuter, statement);
                    statement = null;

                    break;
                }

                // full (outer) join
                case TokenId.Full:
                {
                    Advance();

                    if (LookAheadToken.Id == (short)TokenId.Outer)
                    {
                        Advance();
                    }

                    if (!ConsumeToken(TokenId.Join))
                    {
                        return false;
                    }

                    if (!ParseTableReference(out tableReference))
                    {
                        return false;
                    }

                    if (LookAheadToken.Id == (short)TokenId.On)
                    {
                        Advance();
                        
                        if (!ParseOrExpression(out statement))
                        {
                            return false;
                        }
                    }

                    a = MakeJoinedTable(a, tableReference, TableJoinType.FullOuter, statement);
                    statement = null;

                    break;
                }

                // plain join
                case TokenId.Join:
                {
                    Advance();
                    
                    if (!ParseTableReference(out tableReference))
                    {
                        return false;
                    }

                    if (LookAheadToken.Id == (short)TokenId.On)
                    {
                        Advance();
                        
                        if (!ParseOrExpression(out statement))
                        {
                            return false;
                        }
                    }

                    // A bare JOIN is treated as an inner join, the same as the INNER case but
                    // without the leading keyword.
                    a = MakeJoinedTable(a, tableReference, TableJoinType.Inner, statement);
                    statement = null;

                    break;
                }

                // A token marked in JoinStartBits but matched by no case makes the whole chain
                // fail, with everything read so far lost to the caller.
                default:
                    return false;
            }
        }

        // Only the outermost node gets EndOffset here; the nested nodes built by MakeJoinedTable
        // keep the start range of their left table.
        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// The caller must be on the sampling keyword, which is skipped without a check. SYSTEM or
    /// BERNOULLI must follow, then a parenthesized percentage, then an optional REPEATABLE with a
    /// parenthesized seed. For example, "BERNOULLI (10) REPEATABLE (5)" gives type Bernoulli,
    /// Percent 10 and RepeatSeed 5. The percentage is any expression, and no range is checked here.
    /// </summary>
    private  bool ParseTableSample(out TableSampleClause2 a)
    {
        a = new TableSampleClause2(LookAheadToken.TextRange);

        Advance();

        switch (CurrentTokenId())
        {
            case TokenId.System:
                Advance();
                a.SetSamplingType(TableSampleType.System);
                break;

            case TokenId.Bernoulli:
                Advance();
                a.SetSamplingType(TableSampleType.Bernoulli);
                break;

            // Any other method keyword fails after the leading keyword has already been consumed.
            default:
                return false;
        }

        if (!ConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseOrExpression(out Expression samplingPercentage))
        {
            return false;
        }

        a.Percent = samplingPercentage;

        if (!ConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // optional REPEATABLE

        if (LookAheadToken.Id == (short)TokenId.Repeatable)
        {
            Advance();
            
            if (!ConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            if (!ParseOrExpression(out Expression seed))
            {
                return false;
            }

            a.RepeatSeed = seed;

            if (!ConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads up to three optional parts in fixed order: IN name with optional CYCLE or NO CYCLE,
    /// then INDEX IN name, then LONG IN name with more names after commas. A part is recognized
    /// only after the parts before it, so "INDEX IN x IN y" leaves "IN y" unread. Because every
    /// part is optional, input that starts with none of them succeeds and consumes nothing.
    /// </summary>
    private  bool ParseTableSpaceClauses(out CompositeNode2 a)
    {
        a = new CompositeNode2(LookAheadToken.TextRange);

        if (CurrentTokenId() == TokenId.In)
        {
            Advance();

            if (!ParseName(out IdentifierExpression databaseName))
            {
                return false;
            }

            a.Leading = databaseName;

            // CYCLE and NO CYCLE are consumed but not recorded, so both spellings, and their
            // absence, give the same node; NO must be followed by CYCLE.
            switch (CurrentTokenId())
            {
                case TokenId.Cycle:
                    Advance();
                    break;

                case TokenId.No:
                    Advance();

                    if (!ConsumeToken(TokenId.Cycle))
                    {
                        return false;
                    }

                    break;
            }
        }

        if (CurrentTokenId() == TokenId.Index)
        {
            Advance();

            if (!ConsumeToken(TokenId.In))
            {
                return false;
            }

            if (!ParseName(out IdentifierExpression indexName))
            {
                return false;
            }

            // The three parts go into Leading (the IN name), Trailing (the INDEX IN name) and
            // Parts (the LONG IN names).
            a.Trailing = indexName;
        }

        if (CurrentTokenId() == TokenId.Long)
        {
            Advance();

            if (!ConsumeToken(TokenId.In))
            {
                return false;
            }

            if (!ParseName(out IdentifierExpression longName))
            {
                return false;
            }

            // LONG IN needs at least one name, and each comma after it must be followed by another
            // name.
            a.Parts.Add(longName);

            while (CurrentTokenId() == TokenId.Comma)
            {
                Advance();

                if (!ParseName(out longName))
                {
                    return false;
                }

                a.Parts.Add(longName);
            }
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads exactly one table suffix, chosen by the look-ahead token, and hands it to its own
    /// parser. The result goes into a field of TableDefinitionStatement3 whose name does not
    /// describe the clause (DataSpec, TypeSpec, Check, Computed and so on), and SetSuffixType
    /// records which field is filled. Code that reads the node must go by the suffix type, not by
    /// the field names.
    /// </summary>
    private  bool ParseTableSuffix(out TableDefinitionStatement3 a)
    {
        a = new TableDefinitionStatement3(LookAheadToken.TextRange);

        switch (CurrentTokenId())
        {
            case TokenId.Data:
            {
                if (!ParseDataCapture(out DataCaptureClause dataCaptureClause))
                {
                    return false;
                }

                a.DataSpec = dataCaptureClause;
                a.SetSuffixType(TableSuffixType.DataCapture);
                
                break;
            }

            case TokenId.Organize:
            {
                if (!ParseOrganizeByClause(out OrganizeByClause organizeClause))
                {
                    return false;
                }

                a.TypeSpec = organizeClause;
                a.SetSuffixType(TableSuffixType.OrganizeBy);
                
                break;
            }

            // Cases are tested in written order, so DATA and ORGANIZE are matched before this
            // guard. Any token marked in TableSpaceStartBits is taken here before the later
            // constant cases, even if it is also DISTRIBUTE, PARTITION or another keyword below.
            case var _ when TableSpaceStartBits[LookAheadToken.Id] != 0:
            {
                if (!ParseTableSpaceClauses(out CompositeNode2 seqTableSpaceClauses))
                {
                    return false;
                }

                a.Check = seqTableSpaceClauses;
                a.SetSuffixType(TableSuffixType.TableSpaceClauses);

                break;
            }

            case TokenId.Distribute:
            {
                if (!ParseDistributeClause(out DistributeByClause distributionClause))
                {
                    return false;
                }

                a.Computed = distributionClause;
                a.SetSuffixType(TableSuffixType.Distribution);

                break;
            }

            case TokenId.Partition:
            {
                if (!ParseRangeBoundClause(out NamespaceHolderNode partitioningClause))
                {
                    return false;
                }

                a.FileGroup = partitioningClause;
                a.SetSuffixType(TableSuffixType.Partitioning);

                break;
            }

            case TokenId.Compress:
            {
                if (!ParseCompressOption(out CompressionNode compressClause))
                {
                    return false;
                }

                a.Index = compressClause;
                a.SetSuffixType(TableSuffixType.Compress);

                break;
            }

            // VALUE only starts this suffix when COMPRESSION follows; ParseValueCompression fails
            // otherwise, after VALUE has been consumed.
            case TokenId.Value:
            {
                if (!ParseValueCompression(out CommentNode valueCompressionClause))
                {
                    return false;
                }

                a.Partition = valueCompressionClause;
                a.SetSuffixType(TableSuffixType.ValueCompression);

                break;
            }

            case TokenId.With:
            {
                if (!ParseWithRestrictOnDrop(out PlaceholderNode9 withRestrictOnDropClause))
                {
                    return false;
                }

                a.Storage = withRestrictOnDropClause;
                a.SetSuffixType(TableSuffixType.WithRestrict);

                break;
            }

            // NOT is dispatched to ParseLoggedClause, which reads the rest of the clause.
            case TokenId.Not:
            {
                if (!ParseLoggedClause(out SimpleNode2 loggedClause))
                {
                    return false;
                }

                a.Encryption = loggedClause;
                a.SetSuffixType(TableSuffixType.NotLoggedInitially);

                break;
            }

            case TokenId.Ccsid:
            {
                if (!ParseCcsidClause(out CcsidNode ccsidClause))
                {
                    return false;
                }

                a.Filter = ccsidClause;
                a.SetSuffixType(TableSuffixType.Ccsid);

                break;
            }

            case TokenId.Security:
            {
                if (!ParseAssignmentClause(out ExpressionHolder3 securityPolicyClause))
                {
                    return false;
                }

                a.Reference = securityPolicyClause;
                a.SetSuffixType(TableSuffixType.SecurityPolicy);

                break;
            }

            case TokenId.Options:
            {
                if (!ParseTableOptions(out ItemListNode4 tableOptionsClause))
                {
                    return false;
                }

                a.ForeignKey = tableOptionsClause;
                a.SetSuffixType(TableSuffixType.TableOptions);

                break;
            }

            // A token that starts no known suffix fails without consuming anything, so a caller
            // can use false to end a sequence of suffixes.
            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// The caller must be on CARDINALITY, which is skipped without a check. The kind starts as
    /// Cardinality and becomes CardinalityMultiplier if MULTIPLIER follows; an expression is
    /// required in both forms. For example, "CARDINALITY MULTIPLIER 2" gives CardinalityMultiplier
    /// with expression 2.
    /// </summary>
    private  bool ParseCardinality(out UdfCardinalityNode a)
    {
        a = new UdfCardinalityNode(LookAheadToken.TextRange);

        Advance(); // CARDINALITY

        a.SetCardinality(UdfCardinalityType.Cardinality);

        // optional multiplier

        if (LookAheadToken.Id == (short)TokenId.Multiplier)
        {
            Advance();
            a.SetCardinality(UdfCardinalityType.CardinalityMultiplier);
        }

        if (!ParseOrExpression(out Expression expression))
        {
            return false;
        }

        a.Expression = expression;

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes exactly one token of any id and always succeeds, so the caller must already have
    /// checked which keyword it is; the node spans that single token.
    /// </summary>
    private  bool ParseKeywordOnly(out EmptyStatement2 a)
    {
        a = new EmptyStatement2(LookAheadToken.TextRange);

        Advance();

        a.EndOffset = Token.EndOffset;

        return true;
    }

    //  NEW             [ROW | TABLE] [AS] AliasName |
    private  bool ParseTriggerReferencing(out TriggerReferencingNode a)
    {
        // Requires NEW or OLD, then ROW or TABLE; any other token at either step fails. An
        // optional AS and an identifier follow. The four combinations map to NewRow, NewTable,
        // OldRow and OldTable, so "OLD TABLE AS oldt" gives OldTable with Target oldt.
        IdentifierExpression transitionTableOrVariable;

        a = new TriggerReferencingNode(LookAheadToken.TextRange);

        switch (CurrentTokenId())
        {
            // NEW

            case TokenId.New:
            {
                Advance(); // NEW

                switch (CurrentTokenId())
                {
                    // NEW ROW

                    case TokenId.Row:
                    {
                        if (CurrentTokenId() == TokenId.Row)
                        {
                            Advance(); // ROW
                        }

                        a.SetReferencingKind(TriggerReferencingKind.NewRow);

                        break;
                    }

                    // NEW TABLE

                    case TokenId.Table:
                    {
                        Advance(); // TABLE

                        a.SetReferencingKind(TriggerReferencingKind.NewTable);

                        break;
                    }

                    default:
                        return false;
                }

                break;
            }

            // OLD

            case TokenId.Old:
            {
                Advance(); // OLD

                switch (CurrentTokenId())
                {
                    // OLD ROW

                    case TokenId.Row:
                    {
                        if (CurrentTokenId() == TokenId.Row)
                        {
                            Advance(); // ROW
                        }

                        a.SetReferencingKind(TriggerReferencingKind.OldRow);

                        break;
                    }

                    // OLD TABLE

                    case TokenId.Table:
                    {
                        Advance(); // TABLE

                        a.SetReferencingKind(TriggerReferencingKind.OldTable);

                        break;
                    }

                    default:
                        return false;
                }

                break;
            }

            default:
                return false;
        }

        // AS is optional
        
        if (CurrentTokenId() == TokenId.As)
        {
            Advance(); // AS
        }

        if (!ParseIdentifier(out transitionTableOrVariable))
        {
            return false;
        }

        a.Target = transitionTableOrVariable;

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// The caller must be on VALUE; COMPRESSION is required next, and the node holds nothing beyond
    /// its text range.
    /// </summary>
    private  bool ParseValueCompression(out CommentNode a)
    {
        a = new CommentNode(LookAheadToken.TextRange);

        Advance(); // VALUE

        // COMPRESSION

        if (!ConsumeToken(TokenId.Compression))
        {
            return false;
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword without a check, then reads one or more comma-separated rows. For
    /// example, "VALUES (1, 2), 3" gives two rows: the first with two expressions and the second
    /// with one bare expression.
    /// </summary>
    private  bool ParseValuesList(out ValuesClauseNode a)
    {
        a = new ValuesClauseNode(LookAheadToken.TextRange);

        Advance();

        if (!ParseValueRow(out ExpressionListNode4 valuesListItem))
        {
            return false;
        }

        a.Rows.Add(valuesListItem);

        while (LookAheadToken.Id == (short)TokenId.Comma)
        {
            Advance();

            if (!ParseValueRow(out valuesListItem))
            {
                return false;
            }

            a.Rows.Add(valuesListItem);
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// A parenthesized row holds one or more comma-separated items and sets the IsDistinct flag;
    /// without parentheses, the row is a single bare expression. Each item goes through
    /// ParseDefaultOrExpression, so DEFAULT is accepted wherever an expression is.
    /// </summary>
    private  bool ParseValueRow(out ExpressionListNode4 a)
    {
        a = new ExpressionListNode4(LookAheadToken.TextRange);

        // (exp [, exp]...)

        if (LookAheadToken.Id == (short)TokenId.OpenParen)
        {
            Advance();
            a.SetIsDistinct(true);

            if (!ParseDefaultOrExpression(out Expression expression))
            {
                return false;
            }

            a.Expressions.Add(expression);

            while (LookAheadToken.Id == (short)TokenId.Comma)
            {
                Advance();

                if (!ParseDefaultOrExpression(out expression))
                {
                    return false;
                }

                a.Expressions.Add(expression);
            }

            // The closing parenthesis is required; a row such as "(1, 2" fails after both
            // expressions have been added.
            if (!ConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        // exp

        else if (!LookAheadIs2(TokenId.OpenParen))
        {
            if (!ParseDefaultOrExpression(out Expression expression))
            {
                return false;
            }

            a.Expressions.Add(expression);
        }

        else
        {
            return false;
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a qualified variable name, optionally followed by an element expression between
    /// OpenBrace and CloseBrace tokens. The type is Standard unless the brace form is present,
    /// which switches it to ArrayElement and stores the index in Value.
    /// </summary>
    private  bool ParseVariableReference(out VariableDeclarationNode a)
    {
        a = new VariableDeclarationNode(LookAheadToken.TextRange);

        if (!ParseQualifiedName(out QualifiedName2 variableName))
        {
            return false;
        }

        a.Name = variableName;
        a.SetVariableType(VariableType.Standard);

        // variable elements

        if (LookAheadToken.Id == (short)TokenId.OpenBrace)
        {
            Advance();

            if (!ParseOrExpression(out Expression expression))
            {
                return false;
            }

            a.Value = expression;
            a.SetVariableType(VariableType.ArrayElement);

            if (!ConsumeToken(TokenId.CloseBrace))
            {
                return false;
            }
        }
        
        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading token without a check, then reads one expression into Condition; the
    /// caller decides which keyword that leading token is.
    /// </summary>
    private  bool ParseAssignedValue(out WhereClauseNode a)
    {
        a = new WhereClauseNode(LookAheadToken.TextRange);

        Advance();

        if (!ParseOrExpression(out Expression expression))
        {
            return false;
        }

        a.Condition = expression;

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword without a check, then reads one or more comma-separated common
    /// table expressions into CteItems.
    /// </summary>
    private  bool ParseFieldList(out WithClauseNode2 a)
    {
        a = new WithClauseNode2(LookAheadToken.TextRange);

        Advance();

        if (!ParseCommonTableExpression(out CteNode column))
        {
            return false;
        }

        a.CteItems.Add(column);

        while (LookAheadToken.Id == (short)TokenId.Comma)
        {
            Advance();

            if (!ParseCommonTableExpression(out CteNode columnName))
            {
                return false;
            }

            a.CteItems.Add(columnName);
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Accepts only READ ONLY, stored as ReadOnly, or SCOPE followed by a qualified name, stored as
    /// Scope with the name in Value; anything else fails without consuming.
    /// </summary>
    private  bool ParseWithOption(out WithOptionClause a)
    {
        QualifiedName2 transactionObject;

        a = new WithOptionClause(LookAheadToken.TextRange);

        switch (CurrentTokenId())
        {
            case TokenId.Read:
            {
                Advance(); // READ

                if (!ConsumeToken(TokenId.Only))
                {
                    return false;
                }

                a.SetAttributeType(WithOptionAttributeType.ReadOnly);

                break;
            }

            case TokenId.Scope:
            {
                Advance(); // SCOPE

                if (!ParseQualifiedName(out transactionObject))
                {
                    return false;
                }

                a.Value = transactionObject;
                a.SetAttributeType(WithOptionAttributeType.Scope);

                break;
            }

            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one or more comma-separated key items; each comma commits to another item.
    /// </summary>
    private  bool ParseKeyList(out StatementListNode a)
    {
        a = new StatementListNode(LookAheadToken.TextRange);

        if (!ParseKeyItem(out DualListNode firstItem))
        {
            return false;
        }

        a.Statements.Add(firstItem);

        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance();

            if (!ParseKeyItem(out DualListNode item))
            {
                return false;
            }

            a.Statements.Add(item);
        }

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads the WITH list first and then the query, and attaches the list to the query through
    /// ICteScope. The cast throws if the statement type does not implement that interface. On
    /// failure a stays null, unlike the other methods, which return a partly filled node.
    /// </summary>
    private bool ParseStatementWithPrefix(out Statement a)
    {
        a = null;

        if (!ParseFieldList(out WithClauseNode2 withClause))
        {
            return false;
        }

        if (!ParseExpressionStatement(out SubquerySelectStatement2 query))
        {
            return false;
        }

        a = query;
        ((ICteScope)a).SetWithClause(withClause);

        a.EndOffset = Token.EndOffset;

        return true;

    }

    /// <summary>
    /// Reads an optional name through ParseOptionalName and then a host variable; the second part
    /// is required.
    /// </summary>
    private  bool ParseNameWithType(out NamedPairNode a)
    {
        a = new NamedPairNode(LookAheadToken.TextRange);

        // first keyword

        if (!ParseOptionalName(out IdentifierExpression argumentName))
        {
            return false;
        }

        a.First = argumentName;

        if (!ParseHostVariable(out StringLiteralNode withInitialSetting))
        {
            return false;
        }

        a.Second = withInitialSetting;

        a.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>Advances past the tokens following the current one if they match the supplied sequence.</summary>
    private  bool TryAdvanceSequence(params ReadOnlySpan<TokenId> tokenIds)
    {
        // Compares the tokens after the current one, so tokenIds[i] is checked against the token
        // at Offset + i + 1. For example, at Offset 10 with two ids it needs TokenCount above 12,
        // compares tokens 11 and 12, and only then advances by 2. On any mismatch the position is
        // unchanged.
        if (this.Offset + tokenIds.Length >= this.Lex.TokenCount)
        {
            return false;
        }

        for (int i = 0; i < tokenIds.Length; i++)
        {
            if (Lex.Tokens[this.Offset + i + 1].Id != (short)tokenIds[i])
            {
                return false;
            }
        }

        Advance(tokenIds.Length);

        return true;
    }

    /// <summary>Take a look ahead at the current token (A in A B C), performing no bounds
    /// checking.</summary>
    internal TokenId CurrentTokenId()
    {
        // Used interchangeably with comparing LookAheadToken.Id to a cast TokenId; both read the
        // same token.
        return (TokenId)LookAheadToken.Id;
    }

    /// <summary>Tests whether the current token (A in A B C) matches the supplied TokenId instance,
    /// performing no bounds checking.</summary>
    private  bool LookAheadIs2(TokenId tokenId)
    {
        return LookAheadToken.Id == (short)tokenId;
    }

    /// <summary>Standard column name, including qualified asterisk.</summary>
    private static  bool IsNameLike(TokenId tokenId)
    {
        // '*' counts as a name so that a qualified asterisk such as T.* passes the same test as a
        // column name.
        return tokenId is TokenId.Identifier or TokenId.QuotedIdentifier or TokenId.Multiplication;
    }

    private static  bool IsIdentifierLike(Token token)
    {
        return IsIdentifierLike((TokenId)token.Id);
    }

    /// <summary>Standard column name, including qualified asterisk.</summary>
    private static  bool IsIdentifierLike(TokenId tokenId)
    {
        // The is-pattern binds tighter than ||, so this is true for the three listed ids or for
        // any id from 37 to 735. For example, 36 is false unless it is one of the three, 37 and
        // 735 are true, and 736 is false.
        return tokenId is 
            TokenId.Identifier or 
            TokenId.QuotedIdentifier or 
            TokenId.Multiplication ||
            (short)tokenId is > 36 and < 736;
    }

    /// <summary>
    /// Linear search over the array; the overload below uses the set's own lookup instead.
    /// </summary>
    private static  bool ContainsTokenId(TokenId tokenId, TokenId[] tokenIds)
    {
        return Array.IndexOf(tokenIds, tokenId) >= 0;
    }

    private static  bool ContainsTokenId(TokenId tokenId, IReadOnlySet<TokenId> tokenIds)
    {
        return tokenIds.Contains(tokenId);
    }

    /// <summary>Tests whether the supplied Token instance falls under the given TokenId instance,
    /// performing no bounds checking.</summary>
    private static  bool TokenIdEquals(Token token, TokenId tokenId)
    {
        return token.Id == (short)tokenId;
    }

    /// <summary>Tests whether the current token (A in A B C) matches one of the supplied TokenId
    /// instances, performing no bounds checking.</summary>
    private  bool LookAheadIn(TokenId[] tokenIds)
    {
        // Linear search over the supplied array; callers pass short literal lists, so the cost is
        // a few comparisons.
        return Array.IndexOf(tokenIds, (TokenId)LookAheadToken.Id) >= 0;
    }

    /// <summary>Tests whether any of the supplied TokenId instances match the second token (B in
    /// A B C), performing no bounds checking.</summary>
    private  bool NextTokenIn(TokenId[] tokenIds)
    {
        // GetLookAheadToken(1) is the token just after the current one; it is not consumed.
        var lookAheadTokenId = (TokenId)GetLookAheadToken(1).Id;
        return tokenIds.Any(id => id == lookAheadTokenId);
    }

    private bool NextTokenIn(FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> frozenSet)
    {
        // Looks up the next token's text as a character span in the frozen set's alternate lookup,
        // so no string is created; whether case matters depends on the comparer the set was built
        // with.
        return frozenSet.Contains(Lex.GetSpan(GetLookAheadToken(1).TextRange));
    }

    /// <summary>Tests whether the (A B C) token triple sequentially match the supplied TokenId
    /// instances, performing no bounds checking.</summary>
    private  bool LookAheadSequence(TokenId[] tokenIds)
    {
        // Returns false at end of input before reading anything. The first id is compared with the
        // current token and each later id with GetLookAheadTokenId(i). tokenIds must have at least
        // one element, since an empty array throws at tokenIds[0].
        if (IsAtEnd)
        {
            return false;
        }

        if ((short)tokenIds[0] != LookAheadToken.Id)
        {
            return false;
        }

        for (int i = 1; i < tokenIds.Length; i++)
        {
            if ((short)tokenIds[i] != this.GetLookAheadTokenId(i))
            {
                return false;
            }
        }

        return true;
    }

    /// <summary>Tests whether the second token (B in A B C) matches the TokenId instance.</summary>
    private  bool IsSecondTokenId(TokenId tokenId)
    {
        // Delegates to Ahead2, which tests the token after the current one, the same position
        // NextTokenIn reads.
        return this.Ahead2((short)tokenId);
    }
    
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static  Token TokenAt(ReadOnlySpan<Token> tokens, int index)
    {
        // An index past the end gives Token.NullValue instead of throwing; a negative index still
        // throws.
        return (index < tokens.Length) ? tokens[index] : Token.NullValue;
    }

    private  bool IsSpecialWord()
    {
        // Matches by text rather than token id, so CROSS is found whatever id the lexer gave it.
        return this.MatchesWord("CROSS"); // CROSS
    }

    private  bool IsTypeStart()
    {
        // The tests run in order and the first success wins: INNER followed by a name in
        // InnerFollowNames, a word in ClauseStartNames, CROSS, or a word in KeywordLookup
        // immediately followed by '('.
        if (this.LookAheadIs2(TokenId.Inner) && this.NextTokenIn(InnerFollowNames))
        {
            return true; // INNER JOIN
        }

        if (this.AheadAnyOf(ClauseStartNames))
        {
            return true;
        }

        if (this.IsSpecialWord())
        {
            return true; // CROSS JOIN
        }

        return this.AheadAnyOf(KeywordLookup) && Ahead2((short)TokenId.OpenParen);
    }

    private  bool IsBinaryOperator()
    {
        // Multiplication is included, so '*' counts as an operator here even though IsNameLike and
        // IsIdentifierLike treat it as a name.
        return this.LookAheadIn(
            [
                TokenId.Addition,
                TokenId.Concatenation,
                TokenId.Division,
                TokenId.Equality,
                TokenId.GreaterThan,
                TokenId.GreaterThanOrEqual,
                TokenId.Inequality,
                TokenId.LessThan,
                TokenId.LessThanOrEqual,
                TokenId.Modulo,
                TokenId.Multiplication,
                TokenId.Subtraction
            ]);
    }

    private  bool IsExpressionEnd()
    {
        // True for any binary operator or for one of the listed punctuation tokens, including '('
        // and '.', so a following call or qualifier also ends the test.
        return this.IsBinaryOperator() || this.LookAheadIn(
            [
                TokenId.CloseParen,
                TokenId.Colon,
                TokenId.Comma,
                TokenId.Dot,
                TokenId.OpenParen,
                TokenId.Semicolon
            ]);
    }


    internal  bool IsNonReservedWord()
    {
        // Narrower than IsIdentifierLike: QuotedIdentifier is not accepted, and the keyword range
        // is 560 to 735 inclusive instead of 37 to 735.
        switch (LookAheadToken.Id)
        {
            case (short)TokenId.Identifier:
            case (short)TokenId.Multiplication:
            case >= 560 and <= 735:
                return true;

            default:
                return false;
        }
    }

    private static  TableReferenceNode3 MakeJoinedTable(TableReferenceNode3 a, TableReferenceNode3 b, TableJoinType c, Expression? d)
    {
        // Both the wrapper and the join node take the left table's text range, so a joined table
        // starts where its leftmost table starts.
        var joinedTable = new TableReferenceNode3(a.TextRange);
        joinedTable.SetReferenceType(TableReferenceType.JoinedTable);

        var tableJoin = new TableJoinNode(a.TextRange);
        tableJoin.SetJoinType(c);
        tableJoin.LeftTable = a;
        tableJoin.RightTable = b;
        // The condition may be null, as for CROSS JOIN or a join written without ON.
        tableJoin.Condition = d;

        joinedTable.JoinedTable = tableJoin;

        return joinedTable;
    }

    internal  bool IsCommonWord()
    {
        // Looks up the current token's text, as a span, in CommonWordNames, so the test depends on
        // the word itself and not on its token id.
        return CommonWordNames.Contains(Lex.GetSpan(this.LookAheadToken.TextRange));
    }

    internal  bool IsLiteralToken()
    {
        return this.LookAheadToken.Id == (short)TokenId.Dot;
    }

    internal  bool IsSpecificToken()
    {
        return this.LookAheadToken.Id == 32;
    }

    internal static  bool IsOuterJoin(TableJoinType a)
    {
        return (int)a is >= 2 and <= 4 || a == TableJoinType.RightOuter;
    }

    private  bool IsSpecialKeyword() // PERIOD
    {
        // Matches the current token's text against PERIOD, whatever token id it carries.
        return this.MatchesWord("PERIOD");
    }

    private  bool MatchesWord(string text)
    {
        // HasLookAheadToken fails at end of input, so no text is read past the last token;
        // EqInsensitive ignores case, so "period" and "PERIOD" both match.
        return this.HasLookAheadToken && Lex.GetText(this.LookAheadToken.TextRange).EqInsensitive(text.AsSpan());
    }

    /// <summary>Advances past the current token (A in A B C) if it has the specified TokenId,
    /// returning false if it does not.</summary>
    private  bool ConsumeToken(TokenId tokenId)
    {
        // On a mismatch nothing is consumed, so the callers above can simply return false.
        if (LookAheadToken.Id != (short)tokenId)
        {
            return false;
        }

        Advance();

        return true;
    }

    /// <summary>If not at Eof, advances past the current token (A in A B C) if it has the specified
    /// TokenId, returning false if it does not.</summary>
    private  bool TryConsumeToken(TokenId tokenId)
    {
        // Checks HasLookAheadToken first, so at end of input it returns false without reading
        // LookAheadToken.
        if (!this.HasLookAheadToken || LookAheadToken.Id != (short)tokenId)
        {
            return false;
        }

        Advance();

        return true;
    }

    /// <summary>
    /// MemoryMarshal.Cast reinterprets the 92 longs as 736 bytes, one byte per index; the byte
    /// order inside each long follows the platform's endianness.
    /// </summary>
    private static ReadOnlySpan<byte> FirstTokenBitsA => MemoryMarshal.Cast<long, byte>(new ReadOnlySpan<long>(new long[]
    {
        281474976710656L, 4294967296L, 4294967297L, 4294967296L, 65792L, 0L, 0L, 0L, 0L, 281474976710656L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 256L, 65536L, 0L,
        0L, 72058693549555712L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L
    }));

    /// <summary>
    /// Same layout and size as FirstTokenBitsA: 92 longs read as 736 bytes.
    /// </summary>
    private static ReadOnlySpan<byte> FirstTokenBitsB => MemoryMarshal.Cast<long, byte>(new ReadOnlySpan<long>(new long[]
    {
        281474976710656L, 4294967296L, 4294967297L, 4294967296L, 65792L, 0L, 0L, 0L, 0L, 281474976710656L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 256L, 65536L, 0L,
        0L, 72057594037927936L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L
    }));

    /// <summary>
    /// Same layout and size as FirstTokenBitsA: 92 longs read as 736 bytes.
    /// </summary>
    private static ReadOnlySpan<byte> FirstTokenBitsC => MemoryMarshal.Cast<long, byte>(new ReadOnlySpan<long>(new long[]
    {
        281474976710656L, 4294967296L, 4294967297L, 4294967296L, 65792L, 0L, 0L, 0L, 0L, 281474976710656L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 72058693549555712L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L
    }));

    /// <summary>
    /// Same layout and size as FirstTokenBitsA: 92 longs read as 736 bytes.
    /// </summary>
    private static ReadOnlySpan<byte> FirstTokenBitsD => MemoryMarshal.Cast<long, byte>(new ReadOnlySpan<long>(new long[]
    {
        281474976710656L, 4294967296L, 4294967297L, 4294967296L, 65792L, 0L, 0L, 0L, 0L, 281474976710656L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 72057594037927936L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
        0L, 0L
    }));
}
