/*
 * Turns the token stream for several ALTER forms into syntax nodes by recursive descent. Every
 * method creates its node from the first unconsumed token and then consumes tokens from left to
 * right. It returns false at the first token that does not fit, and callers pass that false
 * straight up. On success each method sets the node's end to the last consumed token. Whether a
 * construct continues is decided in two ways: by comparing the lookahead's TokenId, or by looking
 * up that Id in start-token tables, where a nonzero entry means the token may begin the construct.
 * Nothing rewinds after a failure; ParseTableDefinitionItem is the only method that saves and
 * restores the cursor, and it does so for a single probe.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads the audit name and then one or more audit items. The first item is required. Further
    /// items need no comma: the loop keeps reading as long as the lookahead can start an item.
    /// Unlike the role, user and workload group methods, this one does not skip a leading token
    /// before the name, so the caller must leave the cursor on the name.
    /// </summary>
    private bool ParseAlterServerAuditStatement(out NameAndListStatement stmt)
    {
        Token t = LookAheadToken;
        // The start range comes from the lookahead before anything is consumed. EndOffset is
        // assigned only on the success path, so a node returned with false keeps only the end that
        // its constructor gave it.
        stmt = new NameAndListStatement(t.TextRange);
        if (!ParseObjectNameToken(out SimpleName AuditName)) return false;
        stmt.Name = AuditName;
        if (!ParseServerAuditItem(out ServerAuditSpecNode opt))
        {
            return false;
        }
        stmt.Items.Add(opt);
        // A nonzero entry in AuditItemStartTokens at the lookahead's Id means another item
        // follows. Any token with a zero entry ends the loop and is left for the caller. For
        // example, a WITH clause after a TO FILE clause produces a second entry in Items.
        while (AuditItemStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseServerAuditItem(out ServerAuditSpecNode opt2))
            {
                return false;
            }
            stmt.Items.Add(opt2);
        }
        // Token is the last consumed token, so the statement's range runs through the end of its
        // final item.
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a single KEY = value setting inside TO FILE ( ... ). Each branch consumes the
    /// keyword, records the option type and then requires the equals sign. A keyword not listed
    /// here returns false without being consumed, which makes the caller's option list fail.
    /// </summary>
    private bool ParseServerAuditFileOption(out AlterServerAuditFileOption opt)
    {
        opt = new AlterServerAuditFileOption(LookAheadToken.TextRange);
        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Filepath:
                Advance();
                opt.SetOptionType(AlterServerAuditFileOptionType.FilePath);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // The FILEPATH value must be a quoted string literal; an expression or a name is
                // rejected.
                if (!ParseStringOperand(out QuotedStringLiteral StringLiteral))
                {
                    return false;
                }
                opt.Settings = StringLiteral;
                break;
            case TokenId.Maxsize:
                Advance();
                opt.SetOptionType(AlterServerAuditFileOptionType.MaxSize);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // The MAXSIZE value is read as a full OR-level expression, so it may be more than
                // a single literal.
                if (!ParseOrExpression(out SqlExpression Value))
                {
                    return false;
                }
                opt.FilePath = Value;
                // A size unit marked in FileSizeUnitTokens must follow the number. The unit is
                // consumed but no node is kept for it. If the unit is missing, the whole option
                // fails even though the number parsed.
                if (FileSizeUnitTokens[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                }
                else
                {
                    return false;
                }
                break;
            case TokenId.Max_Rollover_Files:
                Advance();
                opt.SetOptionType(AlterServerAuditFileOptionType.MaxRolloverFiles);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // MAX_ROLLOVER_FILES accepts either an integer literal or UNLIMITED. For
                // UNLIMITED, MaxFiles is never assigned. With this option type, an unassigned
                // MaxFiles is therefore the only sign that UNLIMITED was written.
                TokenId tokenId2 = GetLookAheadTokenKind();
                switch (tokenId2)
                {
                    case TokenId.IntegerLiteral:
                        if (!ParseIdentifierToken(out NumericLiteral MaxRolloverFiles))
                        {
                            return false;
                        }
                        opt.MaxFiles = MaxRolloverFiles;
                        break;
                    case TokenId.Unlimited:
                        Advance();
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Max_Files:
                Advance();
                opt.SetOptionType(AlterServerAuditFileOptionType.MaxFiles);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // MAX_FILES goes straight to the numeric parse, so UNLIMITED is not accepted here
                // and fails.
                if (!ParseIdentifierToken(out NumericLiteral MaxFiles))
                {
                    return false;
                }
                opt.MaxSize = MaxFiles;
                break;
            case TokenId.Reserve_Disk_Space:
                Advance();
                opt.SetOptionType(AlterServerAuditFileOptionType.ReserveDiskSpace);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // RESERVE_DISK_SPACE takes an ON/OFF value through ParseOnOffOption, and that node
                // is stored as it is.
                if (!ParseOnOffOption(out OnOffOptionNode OnOrOff))
                {
                    return false;
                }
                opt.ReserveDiskSpace = OnOrOff;
                break;
            default:
                return false;
        }
        opt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one clause of the audit statement. The forms are: TO followed by a target, WITH
    /// followed by a parenthesised option list, WHERE followed by a predicate, REMOVE WHERE, and
    /// MODIFY NAME = name. The item type is set as soon as the form is known. Each form fills its
    /// own member of the node: Details, Items, Target or Principal.
    /// </summary>
    private bool ParseServerAuditItem(out ServerAuditSpecNode opt)
    {
        opt = new ServerAuditSpecNode(LookAheadToken.TextRange);
        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.To:
                Advance();
                TokenId tokenId2 = GetLookAheadTokenKind();
                switch (tokenId2)
                {
                    // TO FILE needs parentheses around at least one file option, with commas
                    // between options. For example, a FILEPATH setting and a MAXSIZE setting
                    // separated by a comma produce two Details entries in source order.
                    case TokenId.File:
                        Advance();
                        opt.SetItemType(AlterServerAuditItemType.ToFile);
                        if (!TryConsumeToken(TokenId.OpenParen))
                        {
                            return false;
                        }
                        if (!ParseServerAuditFileOption(out AlterServerAuditFileOption Option))
                        {
                            return false;
                        }
                        opt.Details.Add(Option);
                        // Every comma must be followed by another option. A trailing comma before
                        // the closing parenthesis therefore fails, because
                        // ParseServerAuditFileOption rejects the parenthesis.
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseServerAuditFileOption(out AlterServerAuditFileOption Option2))
                            {
                                return false;
                            }
                            opt.Details.Add(Option2);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            return false;
                        }
                        break;
                    // The application log, security log and URL targets take no further tokens
                    // here. Only the item type tells them apart.
                    case TokenId.Application_Log:
                        Advance();
                        opt.SetItemType(AlterServerAuditItemType.ToApplicationLog);
                        break;
                    case TokenId.Security_Log:
                        Advance();
                        opt.SetItemType(AlterServerAuditItemType.ToSecurityLog);
                        break;
                    case TokenId.Url:
                        Advance();
                        opt.SetItemType(AlterServerAuditItemType.ToUrl);
                        break;
                    // Any other token after TO fails. TO has already been consumed at this point
                    // and is not given back.
                    default:
                        return false;
                }
                break;
            case TokenId.With:
                Advance();
                opt.SetItemType(AlterServerAuditItemType.WithAuditOptions);
                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }
                // The WITH list uses the same required-first, comma-repeated pattern as TO FILE.
                // Each element is parsed by ParseAuditOption and appended to Items.
                if (!ParseAuditOption(out AuditOptionClause Action))
                {
                    return false;
                }
                opt.Items.Add(Action);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseAuditOption(out AuditOptionClause Action2))
                    {
                        return false;
                    }
                    opt.Items.Add(Action2);
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
                break;
            case TokenId.Where:
                Advance();
                opt.SetItemType(AlterServerAuditItemType.Where);
                // The predicate is read as an OR-level expression, so AND and OR combinations
                // become a single Target node.
                if (!ParseOrExpression(out SqlExpression Predicate))
                {
                    return false;
                }
                opt.Target = Predicate;
                break;
            case TokenId.Remove:
                Advance();
                // REMOVE must be followed directly by WHERE. The item type is recorded only after
                // both keywords are consumed, and no predicate is read.
                if (!TryConsumeToken(TokenId.Where))
                {
                    return false;
                }
                opt.SetItemType(AlterServerAuditItemType.RemoveWhere);
                break;
            case TokenId.Modify:
                Advance();
                // MODIFY must be followed by NAME and then the equals sign. The new name is stored
                // in Principal.
                if (!TryConsumeToken(TokenId.Name))
                {
                    return false;
                }
                opt.SetItemType(AlterServerAuditItemType.ModifyName);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseObjectNameToken(out SimpleName NewName))
                {
                    return false;
                }
                opt.Principal = NewName;
                break;
            default:
                return false;
        }
        opt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses ADD ( name ) or DROP ( name ) for an audit specification. The item type is recorded
    /// before the parentheses are checked. Exactly one name is allowed inside the parentheses;
    /// anything after the name other than the closing parenthesis makes the item fail.
    /// </summary>
    private bool ParseServerAuditSpecificationItem(out AlterServerAuditSpecificationItem spec)
    {
        spec = new AlterServerAuditSpecificationItem(LookAheadToken.TextRange);

        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Add:
                Advance();
                spec.SetItemType(AlterServerAuditSpecificationItemType.Add);
                break;
            case TokenId.Drop:
                Advance();
                spec.SetItemType(AlterServerAuditSpecificationItemType.Drop);
                break;
            default:
                return false;
        }
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseObjectNameToken(out SimpleName SpecName))
        {
            return false;
        }
        spec.Detail = SpecName;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        spec.EndOffset = Token.EndOffset;
        
        return true;
    }

    /// <summary>
    /// Advance skips the current token without checking its kind, so the caller must leave the
    /// cursor on the token just before the role name. After the name comes exactly one action: ADD
    /// MEMBER, DROP MEMBER or WITH NAME =. Each action writes a different slot: SecondNode,
    /// ThirdNode or FourthNode. For a given statement, only FirstNode and one of those three are
    /// set.
    /// </summary>
    private bool ParseAlterServerRoleStatement(out AlterServerRoleStatement stmt)
    {
        Token t = LookAheadToken;
        stmt = new AlterServerRoleStatement(t.TextRange);

        Advance();
        if (!ParseObjectNameToken(out SimpleName RoleName))
        {
            return false;
        }
        stmt.FirstNode = RoleName;
        TokenId token = GetLookAheadTokenKind();
        switch (token)
        {
            case TokenId.Add:
                Advance();
                stmt.SetRoleType(AlterServerRoleType.AddMember);
                if (!TryConsumeToken(TokenId.Member))
                {
                    return false;
                }
                if (!ParseObjectNameToken(out SimpleName NewMemberName))
                {
                    return false;
                }
                stmt.SecondNode = NewMemberName;
                break;
            case TokenId.Drop:
                Advance();
                stmt.SetRoleType(AlterServerRoleType.DropMember);
                if (!TryConsumeToken(TokenId.Member))
                {
                    return false;
                }
                if (!ParseObjectNameToken(out SimpleName OldMemberName))
                {
                    return false;
                }
                stmt.ThirdNode = OldMemberName;
                break;
            case TokenId.With:
                Advance();
                // WITH must be followed directly by NAME. The role type is recorded only after
                // NAME has been consumed.
                if (!TryConsumeToken(TokenId.Name))
                {
                    return false;
                }
                stmt.SetRoleType(AlterServerRoleType.WithName);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseObjectNameToken(out SimpleName NewName))
                {
                    return false;
                }
                stmt.FourthNode = NewName;
                break;
            default:
                return false;
        }
        stmt.EndOffset = Token.EndOffset;                
        return true;
    }

    /// <summary>
    /// Reads a name, then an optional ON QUEUE clause, then an optional parenthesised list of
    /// contract changes. Both parts are optional, so a bare name succeeds. The name goes into
    /// InsertTarget, the queue into InsertSource and each contract option into InsertValues.
    /// </summary>
    private bool ParseAlterIndexClause(out InsertStatement3 stmt)
    {
        stmt = new InsertStatement3(LookAheadToken.TextRange);
        if (!ParseObjectNameToken(out SimpleName Name))
        {
            return false;
        }
        stmt.InsertTarget = Name;
        if (GetLookAheadTokenKind() == TokenId.On)
        {
            Advance();
            // Once ON is consumed, QUEUE must follow. The queue name is read with
            // ParseColumnReference, so it yields a FullyQualifiedNameNode rather than a
            // SimpleName.
            if (!TryConsumeToken(TokenId.Queue))
            {
                return false;
            }
            if (!ParseColumnReference(out FullyQualifiedNameNode QueueName))
            {
                return false;
            }
            stmt.InsertSource = QueueName;
        }

        // The parentheses are optional. When they are present they must hold at least one ADD or
        // DROP CONTRACT option, and the options must be separated by commas.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseServiceContractOption(out AlterServiceOptionNode Option))
            {
                return false;
            }

            stmt.InsertValues.Add(Option);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseServiceContractOption(out AlterServiceOptionNode Option2))
                {
                    return false;
                }

                stmt.InsertValues.Add(Option2);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Advance skips a leading token without checking it, and then KEY is required. There are two
    /// accepted forms: an optional FORCE followed by REGENERATE, or WITH followed by NEW_ACCOUNT or
    /// OLD_ACCOUNT = 'text' and an optional matching password. Any other token after KEY returns
    /// false.
    /// </summary>
    private bool ParseAlterServiceMasterKeyStatement(out AlterServiceMasterKeyStatement stmt)
    {
        Token t = LookAheadToken;
        stmt = new AlterServiceMasterKeyStatement(t.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Key))
        {
            return false;
        }
        TokenId tokenId = GetLookAheadTokenKind();
        // FORCE is optional. If the lookahead is already REGENERATE, the inner check is false and
        // TryConsumeToken takes REGENERATE directly. Both spellings produce the same key action,
        // Regenerate.
        if (tokenId == TokenId.Force || tokenId == TokenId.Regenerate)
        {
            if (GetLookAheadTokenKind() == TokenId.Force)
            {
                Advance();
            }
            if (!TryConsumeToken(TokenId.Regenerate))
            {
                return false;
            }
            stmt.SetKeyAction(AlterServiceMasterKeyType.Regenerate);
        }
        else if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            TokenId tokenId2 = GetLookAheadTokenKind();
            switch (tokenId2)
            {
                case TokenId.New_Account:
                    Advance();
                    stmt.SetKeyAction(AlterServiceMasterKeyType.WithNewAccount);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringOperand(out QuotedStringLiteral NewAccount))
                    {
                        return false;
                    }
                    stmt.KeyOne = NewAccount;
                    // The password part has no comma and is optional. For example, NEW_ACCOUNT =
                    // 'a' NEW_PASSWORD = 'b' fills KeyOne and KeyFour. After NEW_ACCOUNT only
                    // NEW_PASSWORD is checked, so an OLD_PASSWORD there is left unconsumed for the
                    // caller.
                    if (GetLookAheadTokenKind() == TokenId.New_Password)
                    {
                        Advance();
                        if (!TryConsumeToken(TokenId.Equality))
                        {
                            return false;
                        }
                        if (!ParseStringOperand(out QuotedStringLiteral NewPassword))
                        {
                            return false;
                        }
                        stmt.KeyFour = NewPassword;
                    }
                    break;
                case TokenId.Old_Account:
                    Advance();
                    stmt.SetKeyAction(AlterServiceMasterKeyType.WithOldAccount);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringOperand(out QuotedStringLiteral OldAccount))
                    {
                        return false;
                    }
                    stmt.KeyTwo = OldAccount;
                    // Likewise, only OLD_PASSWORD may follow OLD_ACCOUNT. Its string goes into
                    // KeyThree, next to the account in KeyTwo.
                    if (GetLookAheadTokenKind() == TokenId.Old_Password)
                    {
                        Advance();
                        if (!TryConsumeToken(TokenId.Equality))
                        {
                            return false;
                        }
                        if (!ParseStringOperand(out QuotedStringLiteral OldPassword))
                        {
                            return false;
                        }
                        stmt.KeyThree = OldPassword;
                    }
                    break;
                default:
                    return false;
            }
        }
        else
        {
            return false;
        }
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses ADD CONTRACT name or DROP CONTRACT name. In both cases the name is stored in Setting,
    /// so only the option type shows whether the contract is added or dropped.
    /// </summary>
    private bool ParseServiceContractOption(out AlterServiceOptionNode opt)
    {
        opt = new AlterServiceOptionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Add:
                Advance();
                if (!TryConsumeToken(TokenId.Contract))
                {
                    return false;
                }
                opt.SetOptionType(AlterServiceOptionType.AddContract);
                if (!ParseObjectNameToken(out SimpleName ContractName))
                {
                    return false;
                }
                opt.Setting = ContractName;
                break;
            case TokenId.Drop:
                Advance();
                if (!TryConsumeToken(TokenId.Contract))
                {
                    return false;
                }
                opt.SetOptionType(AlterServiceOptionType.DropContract);
                if (!ParseObjectNameToken(out SimpleName OldContractName))
                {
                    return false;
                }
                opt.Setting = OldContractName;
                break;
            default:
                return false;
        }
        opt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a column name, an optional new type, and then three groups in a fixed order: column
    /// options, a comma-separated constraint list, and separator-free items. A token that belongs
    /// to an earlier group but appears after a later group is not picked up again, and parsing of
    /// the column stops there.
    /// </summary>
    private bool ParseAlterColumnDefinition(out AlterColumnPrecisionNode column)
    {
        Token t = LookAheadToken;
        column = new AlterColumnPrecisionNode(t.TextRange);
        if (!ParseObjectNameToken(out SimpleName ColumnName))
        {
            return false;
        }
        column.OldTypeNode = ColumnName;
        // A type is taken when the lookahead is marked in DataTypeStartTokens or when
        // AheadIsDataTypeName says so. Otherwise NewTypeNode is never assigned, SetChangeType is
        // never called, and the options follow the name directly.
        if (DataTypeStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsDataTypeName())
        {
            if (!ParseTypeName(out SimpleName TypeName))
            {
                return false;
            }
            column.NewTypeNode = TypeName;
            // The change type starts at None and is refined by whatever sits inside the
            // parentheses. For a type followed by (10, 2), reading 10 sets Precision and reading 2
            // sets PrecisionScale. (MAX) sets Max. A type without parentheses stays None.
            column.SetChangeType(AlterColumnPrecisionType.None);
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                TokenId tokenId = GetLookAheadTokenKind();
                switch (tokenId)
                {
                    case TokenId.IntegerLiteral:
                        if (!ParseIdentifierToken(out NumericLiteral Precision))
                        {
                            return false;
                        }
                        column.PrecisionNode = Precision;
                        column.SetChangeType(AlterColumnPrecisionType.Precision);
                        if (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseIdentifierToken(out NumericLiteral Scale))
                            {
                                return false;
                            }
                            column.ScaleNode = Scale;
                            column.SetChangeType(AlterColumnPrecisionType.PrecisionScale);
                        }
                        break;
                    case TokenId.Max:
                        Advance();
                        column.SetChangeType(AlterColumnPrecisionType.Max);
                        break;
                    default:
                        // Any other identifier inside the parentheses is treated as a schema
                        // collection name. It is stored in CollationNode and marked
                        // XmlSchemaCollection. Tokens that are not identifiers fail.
                        if (AheadIsIdentifier())
                        {
                            if (!ParseObjectNameToken(out SimpleName SchemaCollection))
                            {
                                return false;
                            }
                            column.CollationNode = SchemaCollection;
                            column.SetChangeType(AlterColumnPrecisionType.XmlSchemaCollection);
                        }
                        else
                        {
                            return false;
                        }
                        break;
                }
                // The closing parenthesis is required after each of the three inner forms.
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
        }

        // Another column option is read while any of four tests passes: the lookahead has a mark
        // in ColumnOptionStartTokens, the tokens are CONSTRAINT, an identifier and DEFAULT, the
        // token is DEFAULT alone, or AheadIsSpecialKeywordSequence is true. The loop ends at the
        // first token that none of them accepts.
        while (ColumnOptionStartTokens[(int)LookAheadToken.Id] != 0
            || AheadIsTokenSequence(TokenId.Constraint, TokenId.Identifier, TokenId.Default)
            || AheadIsTokenSequence(TokenId.Default)
            || AheadIsSpecialKeywordSequence())
        {
            if (!ParseAlterColumnOption(out AlterColumnNode ColumnOption))
            {
                return false;
            }
            column.ColumnOptions.Add(ColumnOption);
        }

        // Constraints are the only group that uses commas. Once the first constraint starts, each
        // comma must be followed by another one. They are collected in Defaults.
        if (ColumnConstraintStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseColumnConstraint(out ColumnConstraintNode Constraint))
            {
                return false;
            }
            column.Defaults.Add(Constraint);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseColumnConstraint(out ColumnConstraintNode Constraint2))
                {
                    return false;
                }
                column.Defaults.Add(Constraint2);
            }
        }

        // Items repeat without separators for as long as AlterColumnItemStartTokens marks the
        // lookahead, and they are collected in Constraints.
        while (AlterColumnItemStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseAlterColumnItem(out AlterColumnNode2 Item))
            {
                return false;
            }
            column.Constraints.Add(Item);
        }

        column.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Decides what one table element is, in this order: a table constraint (by start-token mark),
    /// a PERIOD clause, or a name. The type set on the item records which parser produced the node.
    /// The result is stored in Definition, Extra, Options or CheckClause depending on the case, so
    /// readers must check the item type first.
    /// </summary>
    private bool ParseTableDefinitionItem(out ConstraintNode2 item)
    {
        Token t = LookAheadToken;
        item = new ConstraintNode2(t.TextRange);
        if (TableConstraintStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseTableConstraint(out AlterTableConstraint Constraint))
            {
                return false;
            }
            item.Definition = Constraint;
            item.SetTableItemType(TableItemType.Constraint);
        }
        else if (GetLookAheadTokenKind() == TokenId.Period)
        {
            if (!ParsePeriodForSystemTime(out PairNode10 Period))
            {
                return false;
            }
            item.Extra = Period;
            item.SetTableItemType(TableItemType.PeriodForSystemTime);
        }
        else if (AheadIsIdentifier())
        {
            // The name is parsed only as a probe. The code records whether a data type name
            // follows and then rewinds with GoToOffset, so the chosen parser reads the column name
            // again from the start. If the probe itself fails, the method returns without
            // rewinding.
            int offset = Offset;
            if (!ParseObjectNameToken(out SimpleName ColumnName))
            {
                return false;
            }
            bool isColumnDefinition = AheadIsDataTypeName();
            GoToOffset(offset);
            // A name followed by a data type name is treated as a column definition. Because of
            // the rewind, the lookahead here is the column name again, so any name that is not
            // followed by a type is handed to ParseComputedColumnDefinition.
            if (isColumnDefinition)
            {
                if (!ParseColumnDefinition(out ClauseListNode2 Definition))
                {
                    return false;
                }
                item.Options = Definition;
                item.SetTableItemType(TableItemType.ColumnDefinition);
            }
            else if (AheadIsIdentifier())
            {
                if (!ParseComputedColumnDefinition(out MultiClauseNode Computed))
                {
                    return false;
                }
                item.CheckClause = Computed;
                item.SetTableItemType(TableItemType.Computed);
            }
            else if (AheadIsIdentifier())
            {
                if (!ParseAlterColumnDefinition(out AlterColumnPrecisionNode AlterColumn))
                {
                    return false;
                }
                item.Reference = AlterColumn;
                item.SetTableItemType(TableItemType.AlterColumn);
            }
            else
            {
                return false;
            }
        }
        else
        {
            return false;
        }
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Advance skips the leading token unchecked. Then come the user name, a required WITH, and one
    /// or more comma-separated settings. Each setting is appended to Items in source order, and a
    /// comma that is not followed by a valid setting fails the statement.
    /// </summary>
    private bool ParseAlterUserStatement(out BlockStatement5 stmt)
    {
        stmt = new BlockStatement5(LookAheadToken.TextRange);
        Advance();
        if (!ParseObjectNameToken(out SimpleName UserName))
        {
            return false;
        }

        stmt.Header = UserName;
        if (!TryConsumeToken(TokenId.With))
        {
            return false;
        }

        if (!ParseUserItem(out AlterUserNode Item))
        {
            return false;
        }

        stmt.Items.Add(Item);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseUserItem(out AlterUserNode Item2))
            {
                return false;
            }

            stmt.Items.Add(Item2);
        }

        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one user setting of the form KEY = value. Each kind stores its value in its own
    /// member: Login for NAME, Password for DEFAULT_SCHEMA, Clause for LOGIN, Roles and Defaults
    /// for the passwords, Name for DEFAULT_LANGUAGE and Options for
    /// ALLOW_ENCRYPTED_VALUE_MODIFICATIONS. Consumers must therefore read the member that matches
    /// the item type.
    /// </summary>
    private bool ParseUserItem(out AlterUserNode stmt)
    {
        stmt = new AlterUserNode(LookAheadToken.TextRange);
        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Name:
                Advance();
                stmt.SetUserItemType(AlterUserItemType.Name);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseObjectNameToken(out SimpleName NewName))
                {
                    return false;
                }

                stmt.Login = NewName;
                break;
            case TokenId.Default_Schema:
                Advance();
                stmt.SetUserItemType(AlterUserItemType.DefaultSchema);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // DEFAULT_SCHEMA accepts either a name or NULL. With NULL no value node is stored,
                // so for this item type an unset schema member stands for NULL.
                if (AheadIsIdentifier())
                {
                    if (!ParseObjectNameToken(out SimpleName DefSchema))
                    {
                        return false;
                    }

                    stmt.Password = DefSchema;
                }
                else
                {
                    if (GetLookAheadTokenKind() != TokenId.Null)
                    {
                        return false;
                    }

                    if (!TryConsumeToken(TokenId.Null))
                    {
                        return false;
                    }
                }

                break;
            case TokenId.Login:
                Advance();
                stmt.SetUserItemType(AlterUserItemType.Login);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // LOGIN is the only setting whose value is read with ParseQualifiedName rather
                // than ParseObjectNameToken.
                if (!ParseQualifiedName(out OperandWrapperNode Login))
                {
                    return false;
                }

                stmt.Clause = Login;
                break;
            case TokenId.Password:
                Advance();
                stmt.SetUserItemType(AlterUserItemType.Password);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral Password))
                {
                    return false;
                }

                stmt.Roles = Password;
                // OLD_PASSWORD may follow the new password directly, without a comma. A comma at
                // this point ends the setting, and the caller then starts the next one.
                if (GetLookAheadTokenKind() == TokenId.Old_Password)
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseStringOperand(out QuotedStringLiteral OldPassword))
                    {
                        return false;
                    }

                    stmt.Defaults = OldPassword;
                }

                break;
            case TokenId.Default_Language:
                Advance();
                stmt.SetUserItemType(AlterUserItemType.DefaultLanguage);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // DEFAULT_LANGUAGE = NONE is consumed without storing a node. Otherwise an
                // identifier is required, and any other token fails.
                if (GetLookAheadTokenKind() == TokenId.None)
                {
                    Advance();
                }
                else
                {
                    if (!AheadIsIdentifier())
                    {
                        return false;
                    }

                    if (!ParseObjectNameToken(out SimpleName DefLanguage))
                    {
                        return false;
                    }

                    stmt.Name = DefLanguage;
                }

                break;
            case TokenId.Allow_Encrypted_Value_Modifications:
                Advance();
                stmt.SetUserItemType(AlterUserItemType.AllowEncryptedValueModifications);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // ALLOW_ENCRYPTED_VALUE_MODIFICATIONS takes an ON/OFF value, which is kept in
                // Options.
                if (!ParseOnOffOption(out OnOffOptionNode OptValue))
                {
                    return false;
                }

                stmt.Options = OptValue;
                break;
            default:
                return false;
        }

        stmt.EndOffset = Token.EndOffset;
        return true;
    }        
    
    /// <summary>
    /// Advance skips the leading token unchecked, and then GROUP and the group name are required.
    /// An optional WITH ( setting, ... ) clause may follow, and after it an optional USING clause.
    /// The order is fixed: a USING clause written before WITH leaves the WITH unread. A bare group
    /// name also succeeds, with Branches left empty.
    /// </summary>
    private bool ParseAlterWorkloadGroupStatement(out IfStatement2 stmt)
    {
        stmt = new IfStatement2(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Group))
        {
            return false;
        }
        if (!ParseObjectNameToken(out SimpleName Group))
        {
            return false;
        }

        stmt.Condition = Group;
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }
            if (!ParseWorkloadGroupItem(out AlterWorkloadGroupItemNode Parameter))
            {
                return false;
            }
            stmt.Branches.Add(Parameter);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseWorkloadGroupItem(out AlterWorkloadGroupItemNode Parameter2))
                {
                    return false;
                }
                stmt.Branches.Add(Parameter2);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        if (GetLookAheadTokenKind() == TokenId.Using)
        {
            Advance();
            // USING takes either a pool name, stored in Body, or DEFAULT, which is consumed with
            // Body left unset. The identifier test runs first.
            if (AheadIsIdentifier())
            {
                if (!ParseObjectNameToken(out SimpleName Pool))
                {
                    return false;
                }
                stmt.Body = Pool;
            }
            else if (GetLookAheadTokenKind() == TokenId.Default)
            {
                if (!TryConsumeToken(TokenId.Default))
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one workload group setting of the form KEY = value. IMPORTANCE takes a keyword from
    /// ImportanceTokens, which is consumed but not stored. The numeric settings are read as
    /// OR-level expressions, and each goes into its own slot: GROUP_MAX_REQUESTS into First,
    /// MAX_DOP into Second, REQUEST_MAX_CPU_TIME_SEC into Third, REQUEST_MAX_MEMORY_GRANT_PERCENT
    /// into Fourth and REQUEST_MEMORY_GRANT_TIMEOUT_SEC into Fifth.
    /// </summary>
    private bool ParseWorkloadGroupItem(out AlterWorkloadGroupItemNode a)
    {
        a = new AlterWorkloadGroupItemNode(LookAheadToken.TextRange);
        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Importance:
                Advance();
                a.SetItemType(AlterWorkloadGroupItemType.Importance);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // A zero entry means the token is not an accepted importance level. The method
                // fails with that token still unconsumed, after IMPORTANCE and the equals sign
                // have been taken.
                if (ImportanceTokens[(int)LookAheadToken.Id] == 0)
                {
                    return false;
                }
                Advance();
                break;
            case TokenId.Request_Max_Memory_Grant_Percent:
                Advance();
                a.SetItemType(AlterWorkloadGroupItemType.RequestMaxMemoryGrantPercent);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOrExpression(out SqlExpression ReqMemGrantPercent))
                {
                    return false;
                }
                a.Fourth = ReqMemGrantPercent;
                break;
            case TokenId.Request_Max_Cpu_Time_Sec:
                Advance();
                a.SetItemType(AlterWorkloadGroupItemType.RequestMaxCpuTimeSec);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOrExpression(out SqlExpression MaxCpuTimeSec))
                {
                    return false;
                }
                a.Third = MaxCpuTimeSec;
                break;
            case TokenId.Request_Memory_Grant_Timeout_Sec:
                Advance();
                a.SetItemType(AlterWorkloadGroupItemType.RequestMemoryGrantTimeoutSec);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOrExpression(out SqlExpression MemGrantTimeoutSec))
                {
                    return false;
                }
                a.Fifth = MemGrantTimeoutSec;
                break;
            case TokenId.Max_Dop:
                Advance();
                a.SetItemType(AlterWorkloadGroupItemType.MaxDop);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOrExpression(out SqlExpression MaxDop))
                {
                    return false;
                }
                a.Second = MaxDop;
                break;
            case TokenId.Group_Max_Requests:
                Advance();
                a.SetItemType(AlterWorkloadGroupItemType.GroupMaxRequests);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOrExpression(out SqlExpression GroupMaxRequest))
                {
                    return false;
                }
                a.First = GroupMaxRequest;
                break;
            default:
                return false;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }        
    
    private bool ParseIdentifierUnsupported(out SimpleName stmt)
    {
        stmt = new SimpleName(LookAheadToken.TextRange);
        return false;
    }
    /// <summary>
    /// Parses one assembly option: PERMISSION_SET = SAFE, EXTERNAL_ACCESS or UNSAFE; VISIBILITY =
    /// ON or OFF; or UNCHECKED DATA. The option type is recorded for all three. Only VISIBILITY
    /// also stores a value node, in Option.
    /// </summary>
    private bool ParseAssemblyOption(out AssemblyOptionNode opt)
    {
        opt = new AssemblyOptionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Permission_Set:
                Advance();
                opt.SetOptionType(AssemblyOptionType.PermissionSet);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // Any of the three permission keywords is accepted and consumed in the same way.
                // Any other token fails after PERMISSION_SET and the equals sign have been
                // consumed.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Safe:
                        Advance();
                        break;
                    case TokenId.External_Access:
                        Advance();
                        break;
                    case TokenId.Unsafe:
                        Advance();
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Visibility:
                Advance();
                opt.SetOptionType(AssemblyOptionType.Visibility);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                if (!ParseOnOffOption(out OnOffOptionNode OnOrOff))
                    return false;
                opt.Option = OnOrOff;
                break;
            case TokenId.Unchecked:
                Advance();
                // UNCHECKED must be followed directly by DATA. The option type is set only after
                // both tokens are consumed.
                if (!TryConsumeToken(TokenId.Data))
                    return false;
                opt.SetOptionType(AssemblyOptionType.UncheckedData);
                break;
            default:
                return false;
        }
        opt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one asymmetric key option: ALGORITHM = one of the RSA keywords listed,
    /// PROVIDER_KEY_NAME = 'text', or CREATION_DISPOSITION = CREATE_NEW or OPEN_EXISTING.
    /// Expression is set only for PROVIDER_KEY_NAME; the other two options succeed with it unset.
    /// </summary>
    private bool ParseAsymmetricKeyOption(out SingleExpressionNode2 opt)
    {
        opt = new SingleExpressionNode2(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Algorithm:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Rsa_4096:
                        Advance();
                        break;
                    case TokenId.Rsa_3072:
                        Advance();
                        break;
                    case TokenId.Rsa_2048:
                        Advance();
                        break;
                    case TokenId.Rsa_1024:
                        Advance();
                        break;
                    case TokenId.Rsa_512:
                        Advance();
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Provider_Key_Name:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                if (!ParseStringOperand(out QuotedStringLiteral ProviderKeyName))
                    return false;
                opt.Expression = ProviderKeyName;
                break;
            case TokenId.Creation_Disposition:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // Only the two listed disposition keywords are accepted. Any other token returns
                // false after the equals sign has been consumed.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Create_New:
                        Advance();
                        break;
                    case TokenId.Open_Existing:
                        Advance();
                        break;
                    default:
                        return false;
                }
                break;
            default:
                return false;
        }
        opt.EndOffset = Token.EndOffset;
        return true;
    }
}
