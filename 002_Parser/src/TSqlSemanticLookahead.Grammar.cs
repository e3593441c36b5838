/*
 * Statement parsers shared by the four T-SQL parser classes that read their statement into the
 * node's members (the members the printers, binders and AstConverter read), in place of the text
 * fallback of TSqlSemanticLookahead.Statements.cs: CREATE/ALTER VIEW (name, columns, attributes,
 * the query, WITH CHECK OPTION), TRUNCATE TABLE (name, partitions), GRANT/DENY/REVOKE (permissions,
 * target, principals, grant option), SET (variable assignment, ON/OFF options, IDENTITY_INSERT,
 * TRANSACTION ISOLATION LEVEL, ROWCOUNT, DATEFIRST, DATEFORMAT, LANGUAGE, LOCK_TIMEOUT, CONTEXT_INFO,
 * DEADLOCK_PRIORITY, STATISTICS ...), ALTER PARTITION FUNCTION (name, SPLIT/MERGE RANGE value) and the
 * DROP forms no parser class holds (the object names). Names are read here; expressions and the view's query come
 * from the parser class through MatchExpression and MatchStatement, so each dialect uses its own
 * expression and SELECT grammar.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal abstract partial class TSqlSemanticLookahead
{
    /// <summary>
    /// A one- to four-part name (server.database.schema.object, parts may be empty as in a..b):
    /// the last part is the object, the ones before it schema, database and server.
    /// </summary>
    private protected bool ReadObjectName(out FullyQualifiedNameNode name)
    {
        // The name node starts at the look-ahead token's range and its EndOffset is set at the
        // end. Each part goes into parts, and a null entry stands for an empty part before a dot.
        // Trace for "a..b": a is read and a dot follows; that dot is consumed; the next dot adds
        // null and is consumed; then b is read with no dot after it. That gives [a, null, b]:
        // object b, no schema, database a.
        name = new FullyQualifiedNameNode(LookAheadToken.TextRange);
        var parts = new System.Collections.Generic.List<SimpleName>();
        while (true)
        {
            // When a dot sits where a name part is expected, an empty part is recorded, and the
            // shared Advance below consumes that dot. A leading dot, as in ".b", works the same
            // way.
            if (GetLookAheadTokenKind() == TokenId.Dot)
                parts.Add(null);
            else if ((IsNamePart(LookAheadToken) || GetLookAheadTokenKind() == TokenId.Public) && GetLookAheadTokenKind() != TokenId.Multiplication)
            {
                Advance();
                parts.Add(new SimpleName(TokenText, Token.TextRange));
                // The loop stops when no dot follows or when four parts have been read. At four
                // parts a following dot is left unread for the caller.
                if (GetLookAheadTokenKind() != TokenId.Dot || parts.Count == 4)
                    break;
            }
            else
                return false;

            // Consumes either the dot after a named part or the dot that stood for an empty part.
            Advance(); // the dot
            // Reaching four parts here means the fourth part was empty, as in "a.b.c..", which
            // fails. A name ending in a dot followed by a non-name fails through the else branch
            // above.
            if (parts.Count == 4)
                return false;
        }

        // parts is never empty here, and its last entry is never null, because the loop only
        // breaks right after adding a named part.
        name.ObjectIdentifier = parts[^1];
        if (parts.Count > 1) name.SchemaIdentifier = parts[^2];
        if (parts.Count > 2) name.DatabaseIdentifier = parts[^3];
        if (parts.Count > 3) name.ServerIdentifier = parts[^4];
        // EndOffset ends at the last consumed token, which is the object part.
        name.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>A parenthesized list of simple names: ( a, b, ... ).</summary>
    private bool ReadNameList(OwnedList<SimpleName> names)
    {
        // Requires "(", at least one name, comma separators and ")", so an empty "( )" fails.
        // Names are appended to the caller's list as they are read, so a failure leaves the names
        // read so far in it.
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!IsNamePart(LookAheadToken)) return false;
            Advance();
            names.Add(new SimpleName(TokenText, Token.TextRange));
        }
        while (TryConsumeToken(TokenId.Comma));
        return TryConsumeToken(TokenId.CloseParen);
    }

    /// <summary>
    /// Delegates to the dialect's MatchExpression. It fails, with a null expression, when the match
    /// fails or yields something other than a SqlExpression, even if tokens were consumed.
    /// </summary>
    private bool ReadExpression(out SqlExpression expression)
    {
        var result = MatchExpression(out var parsed);
        expression = parsed as SqlExpression;
        return result && expression != null;
    }

    // ---------------------------------------------------------------- views

    /// <summary>
    /// VIEW name [ ( column, ... ) ] [ WITH attribute, ... ] AS select [ WITH CHECK OPTION ], the
    /// look-ahead at VIEW. Fills the view's name, columns (SimpleName list), attributes
    /// (ViewAttributeNode list) and query; the out values are the flag for WITH CHECK OPTION.
    /// </summary>
    private bool ReadViewDefinition(out FullyQualifiedNameNode name, OwnedList<SimpleName> columns,
        out ExpressionList attributes, out SelectStatement query, out bool withCheckOption)
    {
        // All out values are set first so that every early return leaves them defined.
        attributes = null;
        query = null;
        withCheckOption = false;
        name = null;
        if (!TryConsumeToken(TokenId.View) || !ReadObjectName(out name)) return false;
        // The column list is optional and is read only when "(" follows the name.
        if (GetLookAheadTokenKind() == TokenId.OpenParen && !ReadNameList(columns)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // The attribute list's range starts at the first attribute word, after WITH has been
            // consumed.
            attributes = new ExpressionList(LookAheadToken.TextRange);
            do
            {
                var attribute = new ViewAttributeNode(LookAheadToken.TextRange);
                // Each attribute word has its underscores dropped and is matched
                // case-insensitively against ViewAttributeType, so VIEW_METADATA is compared with
                // a member spelled ViewMetadata. The Invalid member is rejected like an unknown
                // word.
                if (!Enum.TryParse(TextOf(LookAheadToken).Replace("_", ""), true, out ViewAttributeType type)
                    || type == ViewAttributeType.Invalid)
                    return false;
                Advance();
                attribute.SetAttributeType(type);
                attributes.Entries.Add(attribute);
            }
            while (TryConsumeToken(TokenId.Comma));
            // The list ends at the last attribute read.
            attributes.EndOffset = Token.EndOffset;
        }

        if (!TryConsumeToken(TokenId.As)) return false;
        // The query comes from the dialect's own MatchStatement. Any statement other than a
        // SelectStatement fails the view.
        if (!MatchStatement(out var statement) || statement is not SelectStatement select) return false;
        query = select;

        // WITH and CHECK are tested as a pair, so a WITH not followed by CHECK is left unconsumed.
        // After WITH CHECK, OPTION is required.
        if (AheadIsTokenSequence(TokenId.With, TokenId.Check))
        {
            Advance();
            Advance();
            if (!TryConsumeToken(TokenId.Option)) return false;
            withCheckOption = true;
        }
        return true;
    }

    /// <summary>
    /// The column names go into node.Options, the attribute list into ColumnSpec, the query into
    /// Select and the check flag through SetIsWithCheck.
    /// </summary>
    protected bool ParseCreateView(out CreateViewStatement3 node)
    {
        node = new CreateViewStatement3(LookAheadToken.TextRange);
        if (!ReadViewDefinition(out var name, node.Options, out var attributes, out var query, out var withCheck))
            return false;
        node.Name = name;
        node.ColumnSpec = attributes;
        node.Select = query;
        node.SetIsWithCheck(withCheck);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same grammar as CREATE VIEW, stored in FlaggedStatement5: columns in Options, name in
    /// Target, attributes in Condition, query in Source, and the check flag through SetExtended.
    /// </summary>
    protected bool ParseAlterView(out FlaggedStatement5 node)
    {
        node = new FlaggedStatement5(LookAheadToken.TextRange);
        if (!ReadViewDefinition(out var name, node.Options, out var attributes, out var query, out var withCheck))
            return false;
        node.Target = name;
        node.Condition = attributes;
        node.Source = query;
        node.SetExtended(withCheck);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- TRUNCATE

    /// <summary>
    /// TRUNCATE TABLE name [ WITH ( PARTITIONS ( n | n TO m , ... ) ) ]: the table in Header, each
    /// partition number or range a TruncateItemNode in Statements.
    /// </summary>
    protected bool ParseTruncateStatement(out CompoundStatement2 node)
    {
        // Both TRUNCATE and TABLE must be present; the table name may have up to four parts.
        node = new CompoundStatement2(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Truncate) || !TryConsumeToken(TokenId.Table)) return false;
        if (!ReadObjectName(out var table)) return false;
        node.Header = table;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // WITH must be followed by "( PARTITIONS (".
            if (!TryConsumeToken(TokenId.OpenParen) || !TryConsumeToken(TokenId.Partitions) || !TryConsumeToken(TokenId.OpenParen))
                return false;
            do
            {
                var item = new TruncateItemNode(LookAheadToken.TextRange);
                // Each item starts with an expression, and TO turns it into a range. Trace for
                // "PARTITIONS (2, 4 TO 6)": the first item is PartitionNumberExpression with
                // Operand 2. The second is Range with a TwoOperandNode2 whose First is 4 and
                // Second is 6, spanning from the start of 4 to the end of 6.
                if (!ReadExpression(out var first)) return false;
                if (TryConsumeToken(TokenId.To))
                {
                    if (!ReadExpression(out var last)) return false;
                    item.Target = new TwoOperandNode2(new TextRange(first.StartOffset, Token.EndOffset)) { First = first, Second = last };
                    item.SetItemType(TruncateItemType.Range);
                }
                else
                {
                    item.Operand = first;
                    item.SetItemType(TruncateItemType.PartitionNumberExpression);
                }
                item.EndOffset = Token.EndOffset;
                node.Statements.Add(item);
            }
            while (TryConsumeToken(TokenId.Comma));
            // Two closing parentheses are required: one for the PARTITIONS list and one for the
            // WITH list.
            if (!TryConsumeToken(TokenId.CloseParen) || !TryConsumeToken(TokenId.CloseParen)) return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- GRANT / DENY / REVOKE

    /// <summary>
    /// The permission list: ALL [PRIVILEGES], or permissions separated by commas, each one or more
    /// words (SELECT, ALTER ANY SCHEMA, VIEW DEFINITION, ...) matched against the PermissionType
    /// member spelled by those words run together, with an optional column list.
    /// </summary>
    private bool ReadPermissions(OwnedList<PermissionNode> permissions, out PrivilegesType privileges)
    {
        // SpecificPrivileges is the default; only the ALL branch changes it.
        privileges = PrivilegesType.SpecificPrivileges;
        // ALL, with an optional PRIVILEGES, returns at once, so the permission list stays empty in
        // that case.
        if (GetLookAheadTokenKind() == TokenId.All)
        {
            Advance();
            TryConsumeToken(TokenId.Privileges);
            privileges = PrivilegesType.AllPrivileges;
            return true;
        }

        do
        {
            var permission = new PermissionNode(LookAheadToken.TextRange);
            var words = new System.Text.StringBuilder();
            // Words are gathered until ON, TO, FROM, a comma, "(", ";" or the end of tokens. Each
            // word loses its underscores and is appended with no separator, so "ALTER ANY SCHEMA"
            // becomes "ALTERANYSCHEMA" and is matched case-insensitively against PermissionType.
            while (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.On or TokenId.To or TokenId.From
                       or TokenId.Comma or TokenId.OpenParen or TokenId.Semicolon))
            {
                words.Append(TextOf(LookAheadToken).Replace("_", ""));
                Advance();
            }
            // A spelling with no matching member fails, and so does the enum's default member.
            if (!Enum.TryParse(words.ToString(), true, out PermissionType type) || type == default) return false;
            permission.SetPermission(type);
            // A column list after the permission is read into its Grantees list.
            if (GetLookAheadTokenKind() == TokenId.OpenParen && !ReadNameList(permission.Grantees)) return false;
            permission.EndOffset = Token.EndOffset;
            permissions.Add(permission);
        }
        while (TryConsumeToken(TokenId.Comma));
        return true;
    }

    /// <summary>
    /// ON [ class :: ] name: the securable class word (when "::" follows it) and the object name.
    /// </summary>
    private bool ReadSecurable(out Token securableClass, out FullyQualifiedNameNode target)
    {
        // With no ON the securable is absent: the class is NullValue, the target is null and the
        // result is still true.
        securableClass = Token.NullValue;
        target = null;
        if (GetLookAheadTokenKind() != TokenId.On) return true;
        Advance();
        // A class word is recognised when the two tokens after the look-ahead are both colons. The
        // three Advance calls consume the word and both colons before the object name is read.
        if (AheadTwoIs(TokenId.Colon) && AheadThreeIs(TokenId.Colon))
        {
            securableClass = LookAheadToken;
            Advance();
            Advance();
            Advance();
        }
        return ReadObjectName(out target);
    }

    /// <summary>TO | FROM principal, ... (each a name).</summary>
    private bool ReadPrincipals(OwnedList<FullyQualifiedNameNode> principals)
    {
        // The list must begin with TO or FROM and hold at least one principal. Each principal is
        // read as an object name, which also accepts the public token.
        if (!TryConsumeToken(TokenId.To) && !TryConsumeToken(TokenId.From)) return false;
        do
        {
            if (!ReadObjectName(out var principal)) return false;
            principals.Add(principal);
        }
        while (TryConsumeToken(TokenId.Comma));
        return true;
    }

    /// <summary>
    /// GRANT permissions [ ON [ class :: ] securable ] TO principal, ... [ WITH GRANT OPTION ]
    /// [ AS principal ].
    /// </summary>
    protected bool ParseGrantStatement(out PrivilegeStatement3 node)
    {
        // Permissions go into node.Columns, the ON target into Grantor, the class word into
        // Securable, the principals into Grantees and the AS name into GrantedBy.
        node = new PrivilegeStatement3(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Grant) || !ReadPermissions(node.Columns, out var privileges)) return false;
        node.SetPrivileges(privileges);
        if (!ReadSecurable(out var securableClass, out var target)) return false;
        node.Grantor = target;
        // Securable is set only when a class word was actually read.
        if (securableClass.IsValid)
            node.Securable = new SecurableClassNode(securableClass.TextRange);
        if (!ReadPrincipals(node.Grantees)) return false;
        // WITH is taken only when GRANT follows, and then OPTION is required. Any other WITH is
        // left for the caller.
        if (AheadIsTokenSequence(TokenId.With, TokenId.Grant))
        {
            Advance();
            Advance();
            if (!TryConsumeToken(TokenId.Option)) return false;
            node.SetWithGrantOption(true);
        }
        // AS and a principal name are optional. AS with no readable name fails the statement.
        if (TryConsumeToken(TokenId.As))
        {
            if (!ReadObjectName(out var grantedBy)) return false;
            node.GrantedBy = grantedBy;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DENY permissions [ ON [ class :: ] securable ] TO principal, ... [ CASCADE ].</summary>
    protected bool ParseDenyStatement(out PrivilegeStatement2 node)
    {
        // The ON target is stored in SecurableClass and the class word, as a SimpleName, in
        // ObjectName.
        node = new PrivilegeStatement2(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Deny) || !ReadPermissions(node.Permissions, out var privileges)) return false;
        node.SetPrivilegesType(privileges);
        if (!ReadSecurable(out var securableClass, out var target)) return false;
        node.SecurableClass = target;
        if (securableClass.IsValid)
            node.ObjectName = new SimpleName(TextOf(securableClass), securableClass.TextRange);
        if (!ReadPrincipals(node.Principals)) return false;
        // CASCADE is accepted and consumed but not recorded on the node.
        TryConsumeToken(TokenId.Cascade);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// REVOKE [ GRANT OPTION FOR ] permissions [ ON [ class :: ] securable ] { TO | FROM }
    /// principal, ... [ CASCADE ]; GRANT OPTION FOR sets the grant-option flag.
    /// </summary>
    protected bool ParseRevokeStatement(out GrantStatement3 node)
    {
        // GRANT OPTION is tested as a pair so that a lone GRANT is not taken. After the pair, FOR
        // is required before the flag is set.
        node = new GrantStatement3(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Revoke)) return false;
        if (AheadIsTokenSequence(TokenId.Grant, TokenId.Option))
        {
            Advance();
            Advance();
            if (!TryConsumeToken(TokenId.For)) return false;
            node.SetWithGrantOption(true);
        }
        if (!ReadPermissions(node.Permissions, out var privileges)) return false;
        node.SetPrivilegesType(privileges);
        if (!ReadSecurable(out var securableClass, out var target)) return false;
        // The ON target is stored in Grantee, the class word in Securable and the principals in
        // Grantees. ReadPrincipals accepts either TO or FROM.
        node.Grantee = target;
        if (securableClass.IsValid)
            node.Securable = new SimpleName(TextOf(securableClass), securableClass.TextRange);
        if (!ReadPrincipals(node.Grantees)) return false;
        // As with DENY, CASCADE is consumed without being recorded.
        TryConsumeToken(TokenId.Cascade);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- SET

    private bool ReadOnOff(out OnOffOptionNode onOff)
    {
        // The node is built before the check. The result is false unless ON or OFF is the
        // look-ahead.
        onOff = new OnOffOptionNode(LookAheadToken.TextRange);
        if (TryConsumeToken(TokenId.On)) onOff.SetOnOff(OnOffType.On);
        else if (TryConsumeToken(TokenId.Off)) onOff.SetOnOff(OnOffType.Off);
        else return false;
        return true;
    }

    /// <summary>The enum member spelled by the look-ahead word with its underscores dropped.</summary>
    private bool AheadIsEnumWord<TEnum>(out TEnum value) where TEnum : struct, Enum
        => Enum.TryParse(TextOf(LookAheadToken).Replace("_", "").Replace("DFLT", "DEFAULT", StringComparison.OrdinalIgnoreCase), true, out value)
           && !value.Equals(default(TEnum)) && IsNamePart(LookAheadToken);

    /// <summary>
    /// SET @variable { = | += | -= | *= | /= | %= | &amp;= | ^= | |= } expression,
    /// SET @variable.property = expression, SET @variable.method ( arguments ),
    /// SET option [, option ...] { ON | OFF }, SET IDENTITY_INSERT table { ON | OFF },
    /// SET TRANSACTION ISOLATION LEVEL ..., SET ROWCOUNT | DATEFIRST | LANGUAGE | LOCK_TIMEOUT |
    /// CONTEXT_INFO value, SET DATEFORMAT format, SET DEADLOCK_PRIORITY { LOW | NORMAL | HIGH },
    /// SET STATISTICS { IO | TIME | PROFILE | XML } { ON | OFF }. Other SET forms are read as text.
    /// </summary>
    protected bool ParseSetStatement(out WrapperStatementNode node)
        => ParseSetStatement(new WrapperStatementNode(LookAheadToken.TextRange), out node);

    /// <summary>The same SET grammar into a SetStatement node of the caller's kind.</summary>
    private protected bool ParseSetStatement<T>(T node, out T result) where T : SetStatement
    {
        // result is assigned first, so the caller holds the node even when parsing fails early.
        result = node;
        if (!TryConsumeToken(TokenId.Set)) return false;
        // kind and isSetWord both describe the word right after SET and are taken before any
        // further Advance. isSetWord is true when that word, with underscores dropped and DFLT
        // spelled DEFAULT, names a non-default SetType member and is a name part.
        var kind = GetLookAheadTokenKind();
        var isSetWord = AheadIsEnumWord(out SetType wordKind);
        SqlExpression value;
        OnOffOptionNode onOff;

        // Variable forms: the variable's text is kept in LanguageLiteral.
        if (kind == TokenId.LocalVar)
        {
            Advance();
            node.LanguageLiteral = new SimpleName(TokenText, Token.TextRange);
            // With a dot, "= expression" is a property assignment stored in AnsiNullsOption.
            // Otherwise a parenthesised argument list, which may be empty, is stored in Options as
            // a mutator call.
            if (TryConsumeToken(TokenId.Dot))
            {
                if (!IsNamePart(LookAheadToken)) return false;
                Advance();
                node.Literal = new SimpleName(TokenText, Token.TextRange);
                if (TryConsumeToken(TokenId.Equality))
                {
                    if (!ReadExpression(out value)) return false;
                    node.AnsiNullsOption = value;
                    node.SetSetKind(SetType.LocalVarPropertyAssignment);
                }
                else
                {
                    if (!TryConsumeToken(TokenId.OpenParen)) return false;
                    if (GetLookAheadTokenKind() != TokenId.CloseParen)
                    {
                        do
                        {
                            if (!ReadExpression(out value)) return false;
                            node.Options.Add(value);
                        }
                        while (TryConsumeToken(TokenId.Comma));
                    }
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    node.SetSetKind(SetType.LocalVarMutatorMethod);
                }
            }
            else
            {
                // "=" maps to Assignment. Any other operator token is accepted only when its
                // TokenId name is also an AssignmentOperatorType member name; otherwise the result
                // is Invalid and the statement fails.
                var op = GetLookAheadTokenKind() == TokenId.Equality ? AssignmentOperatorType.Assignment
                    : Enum.TryParse(GetLookAheadTokenKind().ToString(), out AssignmentOperatorType compound) ? compound
                    : AssignmentOperatorType.Invalid;
                if (op == AssignmentOperatorType.Invalid) return false;
                Advance();
                node.SetAssignmentKind(op);
                if (!ReadExpression(out value)) return false;
                node.AnsiNullsOption = value;
                node.SetSetKind(SetType.LocalVarOperation);
            }
        }
        else if (kind == TokenId.Identity_Insert)
        {
            // The table name goes into Body and the ON/OFF switch into Target.
            Advance();
            if (!ReadObjectName(out var table) || !ReadOnOff(out onOff)) return false;
            node.Body = table;
            node.Target = onOff;
            node.SetSetKind(SetType.IdentityInsert);
        }
        else if (kind == TokenId.Transaction)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Isolation) || !TryConsumeToken(TokenId.Level)) return false;
            // Level words are appended with no spaces, and the enum parse is tried after each
            // word, so the first prefix that names a valid member wins. Reading stops at ";", GO,
            // a token that can start a statement, or once the text is 16 characters or longer.
            var words = new System.Text.StringBuilder();
            while (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.Semicolon or TokenId.Go) && words.Length < 16
                   && StatementStartTokens[(int) LookAheadToken.Id] == 0)
            {
                words.Append(TextOf(LookAheadToken));
                Advance();
                if (Enum.TryParse(words.ToString(), true, out TransactionIsolation isolation) && isolation != TransactionIsolation.Invalid)
                {
                    node.SetIsolationLevel(isolation);
                    break;
                }
            }
            // Fails when no level was set by the loop.
            if (node.GetIsolationLevel() == TransactionIsolation.Invalid) return false;
            node.SetSetKind(SetType.TransactionIsolationLevel);
        }
        else if (kind is TokenId.Rowcount || isSetWord && wordKind is SetType.DateFirst
                     or SetType.Language or SetType.LockTimeout or SetType.ContextInfo)
        {
            var setKind = kind == TokenId.Rowcount ? SetType.RowCount : wordKind;
            Advance();
            if (!ReadExpression(out value)) return false;
            switch (setKind)
            {
                case SetType.RowCount: node.FormatOnlyOption = value; break;
                case SetType.DateFirst: node.QuotedIdentifierOption = value; break;
                case SetType.Language: node.RowcountOption = value; break;
                case SetType.LockTimeout: node.NoCountOption = value; break;
                default: node.ArithAbortOption = value; break;
            }
            node.SetSetKind(setKind);
        }
        else if (isSetWord && wordKind == SetType.DateFormat)
        {
            // The format word must name a non-default DateFormatType member and be a name part.
            Advance();
            if (!AheadIsEnumWord(out DateFormatType format)) return false;
            Advance();
            node.SetDateFormat(format);
            node.SetSetKind(SetType.DateFormat);
        }
        else if (isSetWord && wordKind == SetType.DeadlockPriority)
        {
            // The Expression member is rejected, so only word priorities are accepted. Any other
            // priority makes the statement fail rather than fall back to text.
            Advance();
            if (!AheadIsEnumWord(out DeadlockPriorityType priority) || priority == DeadlockPriorityType.Expression) return false;
            Advance();
            node.SetDeadlockPriority(priority);
            node.SetSetKind(SetType.DeadlockPriority);
        }
        else if (kind == TokenId.Statistics)
        {
            Advance();
            // The kind comes from "Statistics" plus the next word, parsed case-insensitively, so
            // STATISTICS IO looks for a SetType member spelled StatisticsIO.
            if (!Enum.TryParse("Statistics" + TextOf(LookAheadToken), true, out SetType statistics)) return false;
            Advance();
            if (!ReadOnOff(out onOff)) return false;
            node.VariableDesignator = onOff;
            node.SetSetKind(statistics);
        }
        else if (AheadIsEnumWord(out SetOnOffItemType _))
        {
            // The first word was checked in the condition above and is checked again inside the
            // loop. One ON or OFF after the last word applies to the whole list; for example "SET
            // A, B ON" gives two items sharing one switch in VariableDesignator.
            do
            {
                if (!AheadIsEnumWord(out SetOnOffItemType itemType)) return false;
                var item = new SetOnOffOption(LookAheadToken.TextRange);
                item.SetItemType(itemType);
                Advance();
                node.Items.Add(item);
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!ReadOnOff(out onOff)) return false;
            node.VariableDesignator = onOff;
            node.SetSetKind(SetType.OnOffItems);
        }
        else if (isSetWord && wordKind == SetType.ResultSetCaching)
        {
            // SET RESULT_SET_CACHING { ON | OFF }, which the limitation analyzers look for
            Advance();
            // This branch comes after the ON/OFF-item branch, so it is reached only when the word
            // is not a SetOnOffItemType member.
            if (!ReadOnOff(out onOff)) return false;
            node.VariableDesignator = onOff;
            node.SetSetKind(SetType.ResultSetCaching);
        }
        else
        {
            // the rarer options (FIPS_FLAGGER, OFFSETS, QUERY_GOVERNOR_COST_LIMIT, TEXTSIZE, ...)
            return ParseStatementText(node, false, out result);
        }

        // Reached only by the structured branches; the text fallback returns earlier with its own
        // result.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- ALTER PARTITION FUNCTION, DROP

    /// <summary>FUNCTION name ( ) { SPLIT | MERGE } RANGE ( value ).</summary>
    protected bool ParseAlterPartitionFunction(out AlterPartitionFunctionNode node)
    {
        // The function name is a single part, and the parentheses after it must be empty.
        node = new AlterPartitionFunctionNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Function) || !IsNamePart(LookAheadToken)) return false;
        Advance();
        node.Name = new SimpleName(TokenText, Token.TextRange);
        if (!TryConsumeToken(TokenId.OpenParen) || !TryConsumeToken(TokenId.CloseParen)) return false;
        if (TryConsumeToken(TokenId.Split)) node.SetAlterType(AlterPartitionFunctionType.SplitRange);
        else if (TryConsumeToken(TokenId.Merge)) node.SetAlterType(AlterPartitionFunctionType.MergeRange);
        else return false;
        // RANGE, "(", an expression and ")" must all follow SPLIT or MERGE; the expression is
        // stored in Value.
        if (!TryConsumeToken(TokenId.Range) || !TryConsumeToken(TokenId.OpenParen) || !ReadExpression(out var value)
            || !TryConsumeToken(TokenId.CloseParen)) return false;
        node.Value = value;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The object-kind words of a DROP (the look-ahead is the first of them) and an optional IF
    /// EXISTS; then the caller reads the name.
    /// </summary>
    private bool ReadDropKind(params TokenId[] words)
    {
        // The words must appear in the given order. IF EXISTS is optional, consumed and not
        // recorded.
        foreach (var word in words)
            if (!TryConsumeToken(word)) return false;
        if (AheadIsTokenSequence(TokenId.If, TokenId.Exists))
        {
            Advance();
            Advance();
        }
        return true;
    }

    /// <summary>
    /// Reads one undotted name part, with the multiplication token excluded. The out value is null
    /// on failure.
    /// </summary>
    private bool ReadSimpleName(out SimpleName name)
    {
        name = null;
        if (!IsNamePart(LookAheadToken) || GetLookAheadTokenKind() == TokenId.Multiplication) return false;
        Advance();
        name = new SimpleName(TokenText, Token.TextRange);
        return true;
    }

    /// <summary>DROP ASSEMBLY [IF EXISTS] name, ... [WITH NO DEPENDENTS].</summary>
    protected bool ParseDropAssembly(out ConditionalBlockStatement2 node)
    {
        // Each assembly name is added to Blocks. WITH NO must be followed by DEPENDENTS, which is
        // consumed without being recorded.
        node = new ConditionalBlockStatement2(LookAheadToken.TextRange);
        if (!ReadDropKind(TokenId.Assembly)) return false;
        do
        {
            if (!ReadSimpleName(out var name)) return false;
            node.Blocks.Add(name);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (AheadIsTokenSequence(TokenId.With, TokenId.No))
        {
            Advance();
            Advance();
            if (!TryConsumeToken(TokenId.Dependents)) return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DROP ASYMMETRIC KEY name [REMOVE PROVIDER KEY].</summary>
    protected bool ParseDropAsymmetricKey(out OptionalStatement node)
    {
        node = new OptionalStatement(LookAheadToken.TextRange);
        if (!ReadDropKind(TokenId.Asymmetric, TokenId.Key) || !ReadSimpleName(out var name)) return false;
        node.Body = name;
        // REMOVE is optional, but once consumed PROVIDER KEY must follow. Without REMOVE the check
        // short-circuits and succeeds.
        if (TryConsumeToken(TokenId.Remove) && !(TryConsumeToken(TokenId.Provider) && TryConsumeToken(TokenId.Key))) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DROP SYMMETRIC KEY name [REMOVE PROVIDER KEY].</summary>
    protected bool ParseDropSymmetricKey(out FlaggedStatement node)
    {
        node = new FlaggedStatement(LookAheadToken.TextRange);
        if (!ReadDropKind(TokenId.Symmetric, TokenId.Key) || !ReadSimpleName(out var name)) return false;
        node.Content = name;
        // Same REMOVE PROVIDER KEY rule as the asymmetric form; the name is stored in Content.
        if (TryConsumeToken(TokenId.Remove) && !(TryConsumeToken(TokenId.Provider) && TryConsumeToken(TokenId.Key))) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DROP AVAILABILITY GROUP name.</summary>
    protected bool ParseDropAvailabilityGroup(out NamedFlagStatement node)
    {
        node = new NamedFlagStatement(LookAheadToken.TextRange);
        // Only the name is stored, in NameNode; IF EXISTS, when present, is consumed by
        // ReadDropKind.
        if (!ReadDropKind(TokenId.Availability, TokenId.Group) || !ReadSimpleName(out var name)) return false;
        node.NameNode = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DROP EVENT SESSION name ON { SERVER | DATABASE }.</summary>
    protected bool ParseDropEventSession(out WrappedStatement10 node)
    {
        node = new WrappedStatement10(LookAheadToken.TextRange);
        if (!ReadDropKind(TokenId.Event, TokenId.Session) || !ReadSimpleName(out var name)) return false;
        node.Body = name;
        // ON must be followed by SERVER or DATABASE; which of the two was given is not recorded.
        if (!TryConsumeToken(TokenId.On) || !(TryConsumeToken(TokenId.Server) || TryConsumeToken(TokenId.Database))) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DROP REMOTE SERVICE BINDING name.</summary>
    protected bool ParseDropRemoteServiceBinding(out TargetStatement node)
    {
        node = new TargetStatement(LookAheadToken.TextRange);
        // The three kind words are required in order; the name is stored in Target.
        if (!ReadDropKind(TokenId.Remote, TokenId.Service, TokenId.Binding) || !ReadSimpleName(out var name)) return false;
        node.Target = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DROP SEARCH PROPERTY LIST name.</summary>
    protected bool ParseDropSearchPropertyList(out SingleOperandStatement node)
    {
        node = new SingleOperandStatement(LookAheadToken.TextRange);
        // The single-part name is stored in Operand.
        if (!ReadDropKind(TokenId.Search, TokenId.Property, TokenId.List) || !ReadSimpleName(out var name)) return false;
        node.Operand = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DROP SENSITIVITY CLASSIFICATION FROM column, ... (each a qualified column name).</summary>
    protected bool ParseDropSensitivityClassification(out StatementBlock node)
    {
        // Each column is read as an object name, so "dbo.t.c" gives object c, schema t and
        // database dbo. Each one is added to Lines.
        node = new StatementBlock(LookAheadToken.TextRange);
        if (!ReadDropKind(TokenId.Sensitivity, TokenId.Classification) || !TryConsumeToken(TokenId.From)) return false;
        do
        {
            if (!ReadObjectName(out var column)) return false;
            node.Lines.Add(column);
        }
        while (TryConsumeToken(TokenId.Comma));
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DROP XML SCHEMA COLLECTION [schema.]name.</summary>
    protected bool ParseDropXmlSchemaCollection(out WrappedStatement node)
    {
        node = new WrappedStatement(LookAheadToken.TextRange);
        // The collection name may be qualified and is stored in Name.
        if (!ReadDropKind(TokenId.Xml, TokenId.Schema, TokenId.Collection) || !ReadObjectName(out var name)) return false;
        node.Name = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- ranking calls

    /// <summary>
    /// OVER ( [ PARTITION BY expression, ... ] [ ORDER BY expression [ASC | DESC], ... ] ) or OVER
    /// window_name: the partition list in Source, the ordering in Condition (DESC sets an item's
    /// flag), the window name in Target. A ROWS/RANGE frame is not read here.
    /// </summary>
    private bool ReadOverClause(out FourPartNode over)
    {
        // Without "(" a single window name is required and stored in Target. With "(" both
        // PARTITION BY and ORDER BY are optional, so "OVER ()" is accepted.
        over = new FourPartNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Over)) return false;
        if (GetLookAheadTokenKind() != TokenId.OpenParen)
        {
            if (!IsNamePart(LookAheadToken)) return false;
            Advance();
            over.Target = new SimpleName(TokenText, Token.TextRange);
            over.EndOffset = Token.EndOffset;
            return true;
        }
        Advance();
        if (GetLookAheadTokenKind() == TokenId.Partition)
        {
            // PARTITION must be followed by BY and at least one expression; the list is stored in
            // Source.
            var partition = new ExpressionList2(LookAheadToken.TextRange);
            Advance();
            if (!TryConsumeToken(TokenId.By)) return false;
            do
            {
                if (!ReadExpression(out var item)) return false;
                partition.Items.Add(item);
            }
            while (TryConsumeToken(TokenId.Comma));
            partition.EndOffset = Token.EndOffset;
            over.Source = partition;
        }
        if (GetLookAheadTokenKind() == TokenId.Order)
        {
            // Each ORDER BY key becomes an OptionalClause2. DESC sets its flag, while ASC is
            // consumed and leaves it unset.
            var order = new SetClauseNode2(LookAheadToken.TextRange);
            Advance();
            if (!TryConsumeToken(TokenId.By)) return false;
            do
            {
                var item = new OptionalClause2(LookAheadToken.TextRange);
                if (!ReadExpression(out var key)) return false;
                item.Clause = key;
                if (TryConsumeToken(TokenId.Desc)) item.SetEnabled(true);
                else TryConsumeToken(TokenId.Asc);
                item.EndOffset = Token.EndOffset;
                order.Assignments.Add(item);
            }
            while (TryConsumeToken(TokenId.Comma));
            order.EndOffset = Token.EndOffset;
            over.Condition = order;
        }
        // ")" must come right after the ordering, so any frame clause makes the read fail.
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        over.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>NAME ( ) OVER ( ... ): the window in the node's Body.</summary>
    private bool ReadRankingCall<T>(T node, out T result) where T : SingleBodyStatement
    {
        // Advance consumes the function name without checking it, because the caller has already
        // chosen this method from that word. The argument parentheses must be empty.
        result = node;
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen) || !TryConsumeToken(TokenId.CloseParen) || !ReadOverClause(out var over)) return false;
        node.Body = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// ROW_NUMBER, RANK and DENSE_RANK share ReadRankingCall and differ only in the node type that
    /// receives the window.
    /// </summary>
    protected bool ParseRowNumberCall(out AliasedNode node) => ReadRankingCall(new AliasedNode(LookAheadToken.TextRange), out node);

    protected bool ParseRankCall(out AstLeafNode node) => ReadRankingCall(new AstLeafNode(LookAheadToken.TextRange), out node);

    protected bool ParseDenseRankCall(out PlaceholderNode7 node) => ReadRankingCall(new PlaceholderNode7(LookAheadToken.TextRange), out node);

    // ---------------------------------------------------------------- COMMIT

    /// <summary>The transaction word and name after COMMIT: [TRAN | TRANSACTION | WORK] [name | @variable].</summary>
    private bool ReadTransactionName(out CommitTranType type, out SimpleName name)
    {
        // TRAN or TRANSACTION sets the Transaction type. WORK returns at once with type Invalid
        // and no name. With none of these words, the result is true with type Invalid.
        type = CommitTranType.Invalid;
        name = null;
        if (TryConsumeToken(TokenId.Tran) || TryConsumeToken(TokenId.Transaction))
            type = CommitTranType.Transaction;
        else if (TryConsumeToken(TokenId.Work))
            return true;
        // A name or variable is read only after TRAN or TRANSACTION. WITH and GO are excluded so
        // that "COMMIT TRAN WITH (...)" does not take WITH as the name.
        if (type == CommitTranType.Transaction && (GetLookAheadTokenKind() == TokenId.LocalVar || IsNamePart(LookAheadToken))
            && GetLookAheadTokenKind() is not (TokenId.With or TokenId.Go) && GetLookAheadTokenKind() != TokenId.Multiplication)
        {
            Advance();
            name = new SimpleName(TokenText, Token.TextRange);
        }
        return true;
    }

    /// <summary>COMMIT [TRAN | TRANSACTION | WORK] [name] [WITH (DELAYED_DURABILITY = ON | OFF)].</summary>
    protected bool ParseCommitStatement(out CommitTransaction node)
    {
        node = new CommitTransaction(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Commit)) return false;
        // WORK is checked before ReadTransactionName consumes it, since that method reports
        // Invalid for WORK. The final type is Work, Transaction, or Invalid for a bare COMMIT.
        var work = GetLookAheadTokenKind() == TokenId.Work;
        if (!ReadTransactionName(out var type, out var name)) return false;
        node.SetTranType(work ? CommitTranType.Work : type);
        node.Name = name;
        // WITH "(" must be followed by "DELAYED_DURABILITY = ON|OFF )"; the switch is stored in
        // Option.
        if (AheadIsTokenSequence(TokenId.With, TokenId.OpenParen))
        {
            Advance();
            Advance();
            if (!TryConsumeToken(TokenId.Delayed_Durability) || !TryConsumeToken(TokenId.Equality) || !ReadOnOff(out var option)
                || !TryConsumeToken(TokenId.CloseParen)) return false;
            node.Option = option;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- CREATE INDEX

    /// <summary>
    /// [CLUSTERED | NONCLUSTERED] [COLUMNSTORE] INDEX name ON table [ ( column [ASC | DESC], ... ) ]
    /// [WITH ( DROP_EXISTING = ON | OFF )] (CREATE already read): the index name in Table, the table
    /// in Source, the key columns in IncludedColumns (DESC flagged), or, for a clustered columnstore
    /// index, the column names in Columns; DROP_EXISTING in Options.
    /// </summary>
    protected bool ParseCreateColumnstoreIndex(out CreateIndexStatement2 node)
    {
        node = new CreateIndexStatement2(LookAheadToken.TextRange);
        // CLUSTERED may come as either the Clustered or the Cluster token. NONCLUSTERED is tried
        // only when CLUSTERED was absent.
        var clustered = TryConsumeToken(TokenId.Clustered) || TryConsumeToken(TokenId.Cluster);
        var nonclustered = !clustered && TryConsumeToken(TokenId.Nonclustered);
        var columnstore = TryConsumeToken(TokenId.Columnstore);
        // For example, CLUSTERED COLUMNSTORE gives ClusteredColumnstore, COLUMNSTORE alone gives
        // Columnstore, and no type words give Invalid. Invalid does not stop the parse.
        node.SetIndexType(clustered ? columnstore ? IndexType.ClusteredColumnstore : IndexType.Clustered
            : nonclustered ? columnstore ? IndexType.NonClusteredColumnstore : IndexType.NonClustered
            : columnstore ? IndexType.Columnstore : IndexType.Invalid);
        if (!TryConsumeToken(TokenId.Index) || !ReadObjectName(out var name)) return false;
        node.Table = name;
        if (!TryConsumeToken(TokenId.On) || !ReadObjectName(out var table)) return false;
        node.Source = table;
        if (TryConsumeToken(TokenId.OpenParen))
        {
            do
            {
                // A clustered columnstore index takes plain column names into Columns. The
                // continue jumps to the while condition, so the comma test still runs.
                if (node.GetIndexType() == IndexType.ClusteredColumnstore)
                {
                    if (!ReadSimpleName(out var column)) return false;
                    node.Columns.Add(column);
                    continue;
                }
                var entry = new ConstraintEntry(LookAheadToken.TextRange);
                // Other index types read each key as a qualified name with an optional ASC or
                // DESC. Only DESC is recorded, through SetFlagged.
                if (!ReadObjectName(out var key)) return false;
                entry.Constraint = key;
                if (TryConsumeToken(TokenId.Desc)) entry.SetFlagged(true);
                else TryConsumeToken(TokenId.Asc);
                entry.EndOffset = Token.EndOffset;
                node.IncludedColumns.Add(entry);
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        // DROP_EXISTING is the only option accepted inside WITH ( ... ); any other option fails
        // the statement.
        if (AheadIsTokenSequence(TokenId.With, TokenId.OpenParen))
        {
            Advance();
            Advance();
            if (!TryConsumeToken(TokenId.Drop_Existing) || !TryConsumeToken(TokenId.Equality) || !ReadOnOff(out var dropExisting)
                || !TryConsumeToken(TokenId.CloseParen)) return false;
            node.Options = dropExisting;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- ALTER SCHEMA

    /// <summary>SCHEMA name TRANSFER [class ::] object (ALTER already read): the schema in SourceNode, the object in TargetName.</summary>
    protected bool ParseAlterSchema(out SchemaTransferStatement node)
    {
        node = new SchemaTransferStatement(LookAheadToken.TextRange);
        // The schema is a single undotted name.
        if (!TryConsumeToken(TokenId.Schema) || !ReadSimpleName(out var schema)) return false;
        node.SourceNode = schema;
        if (!TryConsumeToken(TokenId.Transfer)) return false;
        // A "class ::" prefix before the object is skipped: the word and both colons are consumed
        // and not stored.
        if (AheadTwoIs(TokenId.Colon) && AheadThreeIs(TokenId.Colon))
        {
            Advance();
            Advance();
            Advance();
        }
        if (!ReadObjectName(out var target)) return false;
        node.TargetName = target;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Returns the source text under a token's range. This gives the raw spelling of look-ahead
    /// tokens, which TokenText, describing the consumed token, does not cover.
    /// </summary>
    private string TextOf(Token token) => Lex.GetText(token.TextRange);
}
