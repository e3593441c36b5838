/*
 * Parses one data-type specification from the token stream into a DataTypeSpecifier node, and
 * separately reads a bare base type name into a SimpleName. ParseDataType tries branches in a
 * fixed order: the CURSOR and DOUBLE PRECISION keywords, then TABLE with an optional column list,
 * then built-in type keywords, then identifiers spelled as built-in type names, and last any
 * multi-part name, which becomes a user-defined type if it is not a known type. Variable-length
 * types read their size, or MAX, right after their keyword. Any other type gets an optional
 * trailing size, precision or scale list in a shared final step. Both methods consume tokens as
 * they go and return false on the first mismatch, leaving the stream part-way through the type.
 */
#region Using Directives

using System.Diagnostics.CodeAnalysis;
using Parser.TSQL.Base;
using Util;

#endregion

#pragma warning disable S101

/// <summary>
/// Parser class. This partial class contains members related to parser and syntax
/// constructs.
/// </summary>
internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Returns true with a filled node when a whole type, including any parenthesised size, was
    /// consumed. On false the node may be half-built and tokens may already have been consumed, so
    /// callers cannot simply retry from the same position.
    /// </summary>
    private bool ParseDataType([NotNullWhen(true)] out DataTypeSpecifier? node)
    {
        // The node's start range is taken from the first token before anything is consumed, so the
        // span covers the whole type.
        var col = LookAheadToken;
        node = new DataTypeSpecifier(col.TextRange);

        // Set only by the branch for identifiers spelled as type names; it holds the parsed name
        // so its text can be lowercased and matched.
        SimpleName? typeName = null;
        // Set only by the user-defined branch; it is stored on the node as TypeName when the name
        // does not resolve to a built-in type.
        FullyQualifiedNameNode? userDefinedType = null;

        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
            // CURSOR takes no arguments. The shared size step after the switch checks the size
            // format of Cursor before reading any parentheses.
            case TokenId.Cursor:
                // data type
                Advance();
                node.SetDataType(DataType.Cursor);
                break;
            // DOUBLE is accepted only when PRECISION follows it, and the pair maps to Float.
            // DOUBLE on its own fails after one token has already been consumed.
            case TokenId.Double:
                Advance();
                if (!TryConsumeToken(TokenId.Precision)) return false;
                node.SetDataType(DataType.Float);
                break;
            default:
                // TABLE is checked inside the default branch, ahead of the built-in table lookup,
                // so a TABLE keyword never reaches the per-keyword switch below.
                if (kind == TokenId.Table)
                {
                    // data type
                    Advance();
                    node.SetDataType(DataType.Table);
                    // A bare TABLE with no opening parenthesis is accepted as is, with an empty
                    // Arguments list.
                    if (GetLookAheadTokenKind() != TokenId.OpenParen) break;

                    // open paren
                    Advance();

                    // column definitions...
                    if (!ParseTableItem(out ColumnDefinitionNode4 tableCol)) return false;
                    // Each column definition is appended to Arguments in source order. At least
                    // one definition is required before the first comma.
                    node.Arguments.Add(tableCol);
                    // The second check stops the loop at a trailing ", )" so that comma is left
                    // for the single optional consume before the closing parenthesis. For example,
                    // "(a int, b int,)" stops after b.
                    while (AheadIsTokenSequence(TokenId.Comma) && !AheadIsTokenSequence(TokenId.Comma, TokenId.CloseParen))
                    {
                        Advance(); // comma
                        if (!ParseTableItem(out ColumnDefinitionNode4 extraCol)) return false;
                        node.Arguments.Add(extraCol);
                    }

                    // After the first comma loop, one more definition is parsed if the next token
                    // can start one: a marked start token, an identifier or a special suffix. This
                    // definition has no comma before it. The lookup table is indexed by token id,
                    // and a nonzero entry means the token is a member.
                    if (ColumnDefinitionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsSpecialSuffix())
                    {
                        if (!ParseTableItem(out ColumnDefinitionNode4 con)) return false;
                        node.Arguments.Add(con);
                    }
                    // This loop repeats the comma-separated pattern for anything after that extra
                    // definition. It stops at a trailing ", )" in the same way as the first loop.
                    while (AheadIsTokenSequence(TokenId.Comma) && !AheadIsTokenSequence(TokenId.Comma, TokenId.CloseParen))
                    {
                        Advance();
                        if (!ParseTableItem(out ColumnDefinitionNode4 tCon)) return false;
                        node.Arguments.Add(tCon);
                    }

                    // Allows one trailing comma right before the closing parenthesis.
                    if (GetLookAheadTokenKind() == TokenId.Comma) Advance();

                    // close
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    break;
                }

                // BuiltInDataTypeTokens works like the other token tables: it is indexed by the
                // lookahead token id, and nonzero means the token is a built-in type keyword.
                // Every built-in branch ends with a break that leaves the outer switch, so the
                // shared size step still runs for types such as DECIMAL(10,2).
                if (BuiltInDataTypeTokens[(int)LookAheadToken.Id] != 0)
                {
                    if (GetLookAheadTokenKind() == TokenId.Bigint)
                    {
                        Advance();
                        node.SetDataType(DataType.BigInt);
                        break;
                    }

                    // DEC and DECIMAL both map to Decimal. The token is consumed only when
                    // DecimalTokens marks it. Precision and scale are not read here; the shared
                    // size step after the switch reads them.
                    if (GetLookAheadTokenKind() is TokenId.Decimal or TokenId.Dec)
                    {
                        if (DecimalTokens[(int)LookAheadToken.Id] != 0) Advance();
                        else return false;
                        node.SetDataType(DataType.Decimal);
                        break;
                    }

                    if (GetLookAheadTokenKind() == TokenId.Numeric)
                    {
                        // data type
                        if (!TryConsumeToken(TokenId.Numeric)) return false;
                        node.SetDataType(DataType.Numeric);
                        break;
                    }

                    // INT and INTEGER both map to Int. The gate is the IntegerTokens table.
                    if (GetLookAheadTokenKind() is TokenId.Int or TokenId.Integer)
                    {
                        if (IntegerTokens[(int)LookAheadToken.Id] != 0) Advance();
                        else return false;
                        // data type
                        node.SetDataType(DataType.Int);
                        break;
                    }

                    // The remaining keywords each consume one token and set their type. Only
                    // VARCHAR, NVARCHAR, VARBINARY and XML read parentheses inline. Others such as
                    // CHAR(10) or BINARY(16) get their size from the shared step at the end.
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Smallint:
                            // data type
                            Advance();
                            node.SetDataType(DataType.SmallInt);
                            break;
                        case TokenId.Tinyint:
                            // data type
                            Advance();
                            node.SetDataType(DataType.TinyInt);
                            break;
                        case TokenId.Money:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Money);
                            break;
                        case TokenId.Smallmoney:
                            // data type
                            Advance();
                            node.SetDataType(DataType.SmallMoney);
                            break;
                        case TokenId.Bit:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Bit);
                            break;
                        case TokenId.Float:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Float);
                            break;
                        case TokenId.Real:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Real);
                            break;
                        case TokenId.Datetime:
                            // data type
                            Advance();
                            node.SetDataType(DataType.DateTime);
                            break;
                        case TokenId.Smalldatetime:
                            // data type
                            Advance();
                            node.SetDataType(DataType.SmallDateTime);
                            break;
                        case TokenId.Datetime2:
                            // data type
                            Advance();
                            node.SetDataType(DataType.DateTime2);
                            break;
                        case TokenId.Date:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Date);
                            break;
                        case TokenId.Time:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Time);
                            break;
                        case TokenId.Text:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Text);
                            break;
                        case TokenId.Datetimeoffset:
                            // data type
                            Advance();
                            node.SetDataType(DataType.DateTimeOffset);
                            break;
                        case TokenId.Hierarchyid:
                            // data type
                            Advance();
                            node.SetDataType(DataType.HierarchyId);
                            break;
                        case TokenId.Geometry:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Geometry);
                            break;
                        case TokenId.Geography:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Geography);
                            break;
                        case TokenId.Char:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Char);
                            break;
                        // CHARACTER is a synonym that maps to the same Char type.
                        case TokenId.Character:
                            Advance();
                            node.SetDataType(DataType.Char);
                            break;
                        // VARCHAR reads its parentheses here because MAX must change the type to
                        // VarcharMax. The shared step reads a size only through ParseKeyword and
                        // cannot make that switch.
                        case TokenId.Varchar:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Varchar);
                            if (GetLookAheadTokenKind() != TokenId.OpenParen) break;

                            // open
                            Advance();

                            // size
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.IntegerLiteral:
                                    // An integer size is stored as FirstChild and the type stays
                                    // Varchar. For example, VARCHAR(50) gives Varchar with
                                    // FirstChild holding 50.
                                    if (!ParseKeyword(out var size)) return false;
                                    node.FirstChild = size;
                                    break;
                                case TokenId.Max:
                                    // data type
                                    Advance();
                                    node.SetDataType(DataType.VarcharMax);
                                    break;
                                default:
                                    // Anything other than an integer literal or MAX inside the
                                    // parentheses fails the parse, after "(" has already been
                                    // consumed.
                                    return false;
                            }

                            // close
                            if (!TryConsumeToken(TokenId.CloseParen)) return false;
                            break;
                        case TokenId.Nchar:
                            // data type
                            Advance();
                            node.SetDataType(DataType.NChar);
                            break;
                        // NVARCHAR follows the same pattern as VARCHAR. MAX promotes the type to
                        // NVarcharMax, and an integer size goes into FirstChild.
                        case TokenId.Nvarchar:
                            // data type
                            Advance();
                            node.SetDataType(DataType.NVarchar);
                            if (GetLookAheadTokenKind() != TokenId.OpenParen) break;

                            // open
                            Advance();

                            // size
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.IntegerLiteral:
                                    if (!ParseKeyword(out var size)) return false;
                                    node.FirstChild = size;
                                    break;
                                case TokenId.Max:
                                    // data type
                                    Advance();
                                    node.SetDataType(DataType.NVarcharMax);
                                    break;
                                default:
                                    return false;
                            }

                            // close
                            if (!TryConsumeToken(TokenId.CloseParen)) return false;
                            break;
                        case TokenId.Ntext:
                            // data type
                            Advance();
                            node.SetDataType(DataType.NText);
                            break;
                        case TokenId.Binary:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Binary);
                            break;
                        // VARBINARY follows the same pattern. MAX promotes the type to
                        // VarBinaryMax.
                        case TokenId.Varbinary:
                            // data type
                            Advance();
                            node.SetDataType(DataType.VarBinary);
                            if (GetLookAheadTokenKind() != TokenId.OpenParen) break;

                            // open
                            Advance();

                            // size
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.IntegerLiteral:
                                    if (!ParseKeyword(out var size)) return false;
                                    node.FirstChild = size;
                                    break;
                                case TokenId.Max:
                                    // data type
                                    Advance();
                                    node.SetDataType(DataType.VarBinaryMax);
                                    break;
                                default:
                                    return false;
                            }

                            // close
                            if (!TryConsumeToken(TokenId.CloseParen)) return false;
                            break;
                        case TokenId.Image:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Image);
                            break;
                        // The TIMESTAMP keyword maps to TimeStampRowId.
                        case TokenId.Timestamp:
                            // data type
                            Advance();
                            node.SetDataType(DataType.TimeStampRowId);
                            break;
                        case TokenId.Sql_Variant:
                            // data type
                            Advance();
                            node.SetDataType(DataType.SqlVariant);
                            break;
                        case TokenId.Uniqueidentifier:
                            // data type
                            Advance();
                            node.SetDataType(DataType.UniqueIdentifier);
                            break;
                        case TokenId.Sysname:
                            // data type
                            Advance();
                            node.SetDataType(DataType.SysName);
                            break;
                        case TokenId.Rowversion:
                            // data type
                            Advance();
                            node.SetDataType(DataType.RowVersion);
                            break;
                        // XML may be followed by parentheses holding an optional CONTENT or
                        // DOCUMENT keyword and then a required schema collection name.
                        case TokenId.Xml:
                            // data type
                            Advance();
                            node.SetDataType(DataType.Xml);
                            if (GetLookAheadTokenKind() != TokenId.OpenParen) break;

                            // open
                            Advance();

                            if (GetLookAheadTokenKind() is TokenId.Content or TokenId.Document)
                            {
                                // This inner switch only runs for CONTENT or DOCUMENT, because of
                                // the guard above, so its default arm is never reached. Each
                                // keyword sets a different flag on the node.
                                switch (GetLookAheadTokenKind())
                                {
                                    case TokenId.Content:
                                        Advance();
                                        node.SetIsCollated(true);
                                        break;
                                    case TokenId.Document:
                                        Advance();
                                        node.SetIsNullable(true);
                                        break;
                                    default: return false;
                                }
                            }

                            // The schema collection may be multi-part, as in dbo.MySchemas. It is
                            // required whenever parentheses follow XML, so XML() or XML(CONTENT)
                            // fails.
                            if (!ParseMultiPartIdentifier(out var xmlSchemaCollectionReference)) return false;
                            // The schema collection reference is stored in the node's Scale slot.
                            node.Scale = xmlSchemaCollectionReference;

                            // close
                            if (!TryConsumeToken(TokenId.CloseParen)) return false;
                            break;
                        default:
                            return false;
                    }
                    // Leaves the outer switch after any built-in keyword branch, so the shared
                    // size step still runs.
                    break;
                }

                // This branch handles a type written as an identifier rather than a keyword, whose
                // text matches a built-in type name. The name is lowercased, so matching ignores
                // case.
                if (AheadIsDataTypeName())
                {
                    // ParseIdentifier2 fills typeName, whose Name is compared against each
                    // resolved string in order. The first match wins, and several strings can map
                    // to the same type.
                    if (!ParseIdentifier2(out typeName)) return false;
                    var name = typeName.Name.ToLowerInvariant();
                    node.SetDataType(name switch
                    {
                        _ when name == StringResolver.GetString(-322528701) => DataType.Table,
                        _ when name == StringResolver.GetString(-322524524) => DataType.Cursor,
                        _ when name == StringResolver.GetString(-322485823) => DataType.Float,
                        _ when name == StringResolver.GetString(-322517890) => DataType.BigInt,
                        _ when name == StringResolver.GetString(-322520783) => DataType.Decimal,
                        _ when name == StringResolver.GetString(-322520802) => DataType.Decimal,
                        _ when name == StringResolver.GetString(-322520036) => DataType.Numeric,
                        _ when name == StringResolver.GetString(-322520282) => DataType.Int,
                        _ when name == StringResolver.GetString(-322520195) => DataType.Int,
                        _ when name == StringResolver.GetString(-322522685) => DataType.SmallInt,
                        _ when name == StringResolver.GetString(-322482444) => DataType.TinyInt,
                        _ when name == StringResolver.GetString(-322482458) => DataType.Money,
                        _ when name == StringResolver.GetString(-322482662) => DataType.SmallMoney,
                        _ when name == StringResolver.GetString(-322527585) => DataType.Bit,
                        _ when name == StringResolver.GetString(-322520852) => DataType.Float,
                        _ when name == StringResolver.GetString(-322519221) => DataType.Real,
                        _ when name == StringResolver.GetString(-322517465) => DataType.DateTime,
                        _ when name == StringResolver.GetString(-322482677) => DataType.SmallDateTime,
                        _ when name == StringResolver.GetString(-322482633) => DataType.DateTime2,
                        _ when name == StringResolver.GetString(-322517456) => DataType.Date,
                        _ when name == StringResolver.GetString(-322523130) => DataType.Time,
                        _ when name == StringResolver.GetString(-322485784) => DataType.Text,
                        _ when name == StringResolver.GetString(-322482649) => DataType.DateTimeOffset,
                        _ when name == StringResolver.GetString(-322482608) => DataType.HierarchyId,
                        _ when name == StringResolver.GetString(-322482562) => DataType.Geometry,
                        _ when name == StringResolver.GetString(-322482575) => DataType.Geography,
                        _ when name == StringResolver.GetString(-322512235) => DataType.Char,
                        _ when name == StringResolver.GetString(-322521125) => DataType.Char,
                        _ when name == StringResolver.GetString(-322522605) => DataType.Varchar,
                        _ when name == StringResolver.GetString(-322519687) => DataType.NChar,
                        _ when name == StringResolver.GetString(-322520050) => DataType.NVarchar,
                        _ when name == StringResolver.GetString(-322482591) => DataType.NText,
                        _ when name == StringResolver.GetString(-322517901) => DataType.Binary,
                        _ when name == StringResolver.GetString(-322522378) => DataType.VarBinary,
                        _ when name == StringResolver.GetString(-322485867) => DataType.Image,
                        _ when name == StringResolver.GetString(-322523056) => DataType.TimeStampRowId,
                        _ when name == StringResolver.GetString(-322485879) => DataType.SqlVariant,
                        _ when name == StringResolver.GetString(-322485833) => DataType.UniqueIdentifier,
                        _ when name == StringResolver.GetString(-322485809) => DataType.SysName,
                        _ when name == StringResolver.GetString(-322485794) => DataType.RowVersion,
                        _ when name == StringResolver.GetString(-322529425) => DataType.Xml,
                        _ => DataType.Invalid
                    });

                    // A name with no match becomes Invalid and fails the parse here, after the
                    // identifier was already consumed.
                    if (node.GetDataType() == DataType.Invalid) return false;
                    // Only Varchar, NVarchar and VarBinary read an inline size in this branch.
                    // Like the keyword branch, MAX promotes them to their Max variants, and an
                    // integer size goes into FirstChild.
                    if (node.GetDataType() == DataType.Varchar && GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        // open
                        Advance();

                        // size
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.IntegerLiteral:
                                if (!ParseKeyword(out var size)) return false;
                                node.FirstChild = size;
                                break;
                            case TokenId.Max:
                                Advance();
                                node.SetDataType(DataType.VarcharMax);
                                break;
                            default:
                                return false;
                        }

                        // close
                        if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    }

                    // This has the same shape as the varchar block above, for NVarchar. It runs
                    // only when the name resolved to NVarchar and "(" follows.
                    if (node.GetDataType() == DataType.NVarchar && GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        // open
                        Advance();

                        // size
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.IntegerLiteral:
                                if (!ParseKeyword(out var size)) return false;
                                node.FirstChild = size;
                                break;
                            case TokenId.Max:
                                Advance();
                                node.SetDataType(DataType.NVarcharMax);
                                break;
                            default:
                                return false;
                        }

                        // close
                        if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    }

                    // This has the same shape again, for VarBinary, with MAX promoting the type to
                    // VarBinaryMax.
                    if (node.GetDataType() == DataType.VarBinary && GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        // open
                        Advance();

                        // size
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.IntegerLiteral:
                                if (!ParseKeyword(out var size)) return false;
                                node.FirstChild = size;
                                break;
                            case TokenId.Max:
                                Advance();
                                node.SetDataType(DataType.VarBinaryMax);
                                break;
                            default:
                                return false;
                        }

                        // close
                        if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    }
                }
                else if (TypeNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                {
                    // user-defined type
                    if (!ParseMultiPartIdentifier(out userDefinedType)) return false;
                    // After ParseMultiPartIdentifier, TokenText is the last consumed token, which
                    // is the final name part. One pair of enclosing brackets or double quotes is
                    // removed before the lookup. For example, "[nvarchar]" (length 10) becomes
                    // Substring(1, 8), which is "nvarchar".
                    node.SetDataType(TSqlSemanticLookahead.ParseDataType(Util.Helper.IsEnclosed(TokenText.AsSpan(), '[', ']') || Util.Helper.IsEnclosed(TokenText.AsSpan(), '"', '"') ? TokenText.Substring(1, TokenText.Length - 2) : TokenText));
                    // A name that does not resolve to a known type becomes UserDefined and keeps
                    // the full multi-part name in TypeName. Schema-qualified names such as
                    // dbo.MyType end up here.
                    if (node.GetDataType() == DataType.Invalid)
                    {
                        // user defined type
                        node.SetDataType(DataType.UserDefined);
                        node.TypeName = userDefinedType;
                    }

                    // A resolved built-in name reads its size inline only when it is
                    // variable-length and "(" follows. User-defined types never read parentheses
                    // here.
                    if (node.GetDataType() != DataType.UserDefined && AheadIsTokenSequence(TokenId.OpenParen) && TSqlSemanticLookahead.IsVariableLengthType(node.GetDataType()))
                    {
                        // open
                        Advance();

                        // max
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.IntegerLiteral:
                                if (!ParseKeyword(out var size)) return false;
                                node.FirstChild = size;
                                break;
                            case TokenId.Max:
                                Advance();
                                // MAX maps the current type to its max-length form through
                                // ToMaxLengthType.
                                node.SetDataType(TSqlSemanticLookahead.ToMaxLengthType(node.GetDataType()));
                                break;
                            default:
                                return false;
                        }

                        // close
                        if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    }
                }
                else
                {
                    // A token that is neither a built-in type, a type-name identifier nor a
                    // possible name start fails the parse without consuming anything.
                    return false;
                }

                break;
        }

        // size
        if (AheadIsTokenSequence(TokenId.OpenParen) && TSqlSemanticLookahead.GetDataTypeSizeFormat(node.GetDataType()) != DataTypeSizeFormat.Standalone)
        {
            Advance();
            // The first value always becomes FirstChild: the length for CHAR(10) or the precision
            // for DECIMAL(10,2).
            if (!ParseKeyword(out var size)) return false;
            node.FirstChild = size;

            // comma PRECISION, SCALE?
            if (TSqlSemanticLookahead.GetDataTypeSizeFormat(node.GetDataType()) == DataTypeSizeFormat.PrecisionScale && AheadIsTokenSequence(TokenId.Comma))
            {
                Advance();
                if (!ParseKeyword(out var scale)) return false;
                node.SecondChild = scale;
            }

            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        // The node ends where the last consumed token ends, so the range covers any size list or
        // closing parenthesis.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a base type name and returns it as a SimpleName built from the last consumed token. It
    /// accepts a built-in type keyword, or a type-name identifier that resolves to a known data
    /// type. No size or parentheses are read here.
    /// </summary>
    private bool ParseBaseTypeName([NotNullWhen(true)] out SimpleName? result)
    {
        // This placeholder is replaced at the end on success. On failure the caller still receives
        // this object, even though the method returns false.
        result = new SimpleName(LookAheadToken.TextRange);
        FullyQualifiedNameNode? projectType = null;

        // Each listed keyword consumes one token and nothing more. This keyword list is not the
        // same as ParseDataType's, so keywords not listed here, such as CURSOR, TABLE, TEXT or
        // SYSNAME, go to the default branch.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Bigint:
                Advance();
                break;
            case TokenId.Decimal:
                Advance();
                break;
            case TokenId.Numeric:
                Advance();
                break;
            case TokenId.Int:
                Advance();
                break;
            case TokenId.Integer:
                Advance();
                break;
            case TokenId.Smallint:
                Advance();
                break;
            case TokenId.Tinyint:
                Advance();
                break;
            case TokenId.Money:
                Advance();
                break;
            case TokenId.Smallmoney:
                Advance();
                break;
            case TokenId.Bit:
                Advance();
                break;
            case TokenId.Float:
                Advance();
                break;
            case TokenId.Real:
                Advance();
                break;
            case TokenId.Double:
                Advance();
                break;
            case TokenId.Datetime:
                Advance();
                break;
            case TokenId.Smalldatetime:
                Advance();
                break;
            case TokenId.Datetime2:
                Advance();
                break;
            case TokenId.Date:
                Advance();
                break;
            case TokenId.Time:
                Advance();
                break;
            case TokenId.Datetimeoffset:
                Advance();
                break;
            case TokenId.Hierarchyid:
                Advance();
                break;
            case TokenId.Geometry:
                Advance();
                break;
            case TokenId.Geography:
                Advance();
                break;
            case TokenId.Char:
                Advance();
                break;
            case TokenId.Varchar:
                Advance();
                break;
            case TokenId.Nchar:
                Advance();
                break;
            case TokenId.Nvarchar:
                Advance();
                break;
            case TokenId.Ntext:
                Advance();
                break;
            case TokenId.Binary:
                Advance();
                break;
            case TokenId.Varbinary:
                Advance();
                break;
            case TokenId.Image:
                Advance();
                break;
            case TokenId.Timestamp:
                Advance();
                break;
            case TokenId.Sql_Variant:
                Advance();
                break;
            case TokenId.Uniqueidentifier:
                Advance();
                break;
            case TokenId.Xml:
                Advance();
                break;
            default:
                // In the default branch a name is accepted only if its final part resolves to a
                // known type, after the same bracket or quote stripping as in ParseDataType. A
                // user-defined name therefore fails here.
                if (AheadIsDataTypeName())
                {
                    if (!ParseMultiPartIdentifier(out projectType)) return false;
                    if (TSqlSemanticLookahead.ParseDataType(Util.Helper.IsEnclosed(TokenText.AsSpan(), '[', ']') || Util.Helper.IsEnclosed(TokenText.AsSpan(), '"', '"') ? TokenText.Substring(1, TokenText.Length - 2) : TokenText) == DataType.Invalid) return false;
                }
                else return false;
                break;
        }

        // The result uses the text and range of the last consumed token only. For a multi-part
        // name such as sys.[int], that is the final part, and the text keeps any brackets.
        result = new SimpleName(TokenText, Token.TextRange)
        {
            EndOffset = Token.EndOffset
        };
        return true;
    }
}
