/*
 * Statement parsers shared by the four T-SQL parser classes that read their statement into the
 * node's members (the members the printers, binders and AstConverter read), in place of the text
 * fallback of TSqlSemanticLookahead.Statements.cs: CREATE/ALTER VIEW (name, columns, attributes,
 * the query, WITH CHECK OPTION), TRUNCATE TABLE (name, partitions), GRANT/DENY/REVOKE (permissions,
 * target, principals, grant option). Names are read here; expressions and the view's query come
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
        name = new FullyQualifiedNameNode(LookAheadToken.TextRange);
        var parts = new System.Collections.Generic.List<SimpleName>();
        while (true)
        {
            if (GetLookAheadTokenKind() == TokenId.Dot)
                parts.Add(null);
            else if (IsNamePart(LookAheadToken) && GetLookAheadTokenKind() != TokenId.Multiplication)
            {
                Advance();
                parts.Add(new SimpleName(TokenText, Token.TextRange));
                if (GetLookAheadTokenKind() != TokenId.Dot || parts.Count == 4)
                    break;
            }
            else
                return false;

            Advance(); // the dot
            if (parts.Count == 4)
                return false;
        }

        name.ObjectIdentifier = parts[^1];
        if (parts.Count > 1) name.SchemaIdentifier = parts[^2];
        if (parts.Count > 2) name.DatabaseIdentifier = parts[^3];
        if (parts.Count > 3) name.ServerIdentifier = parts[^4];
        name.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>A parenthesized list of simple names: ( a, b, ... ).</summary>
    private bool ReadNameList(OwnedList<SimpleName> names)
    {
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
        attributes = null;
        query = null;
        withCheckOption = false;
        name = null;
        if (!TryConsumeToken(TokenId.View) || !ReadObjectName(out name)) return false;
        if (GetLookAheadTokenKind() == TokenId.OpenParen && !ReadNameList(columns)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            attributes = new ExpressionList(LookAheadToken.TextRange);
            do
            {
                var attribute = new ViewAttributeNode(LookAheadToken.TextRange);
                if (!Enum.TryParse(TextOf(LookAheadToken).Replace("_", ""), true, out ViewAttributeType type)
                    || type == ViewAttributeType.Invalid)
                    return false;
                Advance();
                attribute.SetAttributeType(type);
                attributes.Entries.Add(attribute);
            }
            while (TryConsumeToken(TokenId.Comma));
            attributes.EndOffset = Token.EndOffset;
        }

        if (!TryConsumeToken(TokenId.As)) return false;
        if (!MatchStatement(out var statement) || statement is not SelectStatement select) return false;
        query = select;

        if (AheadIsTokenSequence(TokenId.With, TokenId.Check))
        {
            Advance();
            Advance();
            if (!TryConsumeToken(TokenId.Option)) return false;
            withCheckOption = true;
        }
        return true;
    }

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
        node = new CompoundStatement2(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Truncate) || !TryConsumeToken(TokenId.Table)) return false;
        if (!ReadObjectName(out var table)) return false;
        node.Header = table;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen) || !TryConsumeToken(TokenId.Partitions) || !TryConsumeToken(TokenId.OpenParen))
                return false;
            do
            {
                var item = new TruncateItemNode(LookAheadToken.TextRange);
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
        privileges = PrivilegesType.SpecificPrivileges;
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
            while (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.On or TokenId.To or TokenId.From
                       or TokenId.Comma or TokenId.OpenParen or TokenId.Semicolon))
            {
                words.Append(TextOf(LookAheadToken).Replace("_", ""));
                Advance();
            }
            if (!Enum.TryParse(words.ToString(), true, out PermissionType type) || type == default) return false;
            permission.SetPermission(type);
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
        securableClass = Token.NullValue;
        target = null;
        if (GetLookAheadTokenKind() != TokenId.On) return true;
        Advance();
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
        node = new PrivilegeStatement3(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Grant) || !ReadPermissions(node.Columns, out var privileges)) return false;
        node.SetPrivileges(privileges);
        if (!ReadSecurable(out var securableClass, out var target)) return false;
        node.Grantor = target;
        if (securableClass.IsValid)
            node.Securable = new SecurableClassNode(securableClass.TextRange);
        if (!ReadPrincipals(node.Grantees)) return false;
        if (AheadIsTokenSequence(TokenId.With, TokenId.Grant))
        {
            Advance();
            Advance();
            if (!TryConsumeToken(TokenId.Option)) return false;
            node.SetWithGrantOption(true);
        }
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
        node = new PrivilegeStatement2(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Deny) || !ReadPermissions(node.Permissions, out var privileges)) return false;
        node.SetPrivilegesType(privileges);
        if (!ReadSecurable(out var securableClass, out var target)) return false;
        node.SecurableClass = target;
        if (securableClass.IsValid)
            node.ObjectName = new SimpleName(TextOf(securableClass), securableClass.TextRange);
        if (!ReadPrincipals(node.Principals)) return false;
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
        node.Grantee = target;
        if (securableClass.IsValid)
            node.Securable = new SimpleName(TextOf(securableClass), securableClass.TextRange);
        if (!ReadPrincipals(node.Grantees)) return false;
        TryConsumeToken(TokenId.Cascade);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private string TextOf(Token token) => Lex.GetText(token.TextRange);
}
