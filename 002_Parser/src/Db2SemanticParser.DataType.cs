/*
 * The data type rule of Db2SemanticParser, written from its callers (column definitions, CAST
 * targets, routine parameters and return types), which all read a type into a DataTypeNode. A
 * type starts with a type keyword; anything else that names an object is a user-defined type.
 * Length, precision and scale are IntegerLiteralNode2 children; a LOB length may carry a K, M or G
 * unit and a string length CODEUNITS16 or CODEUNITS32; TIME and TIMESTAMP take WITH TIME ZONE.
 * The type keywords come from the Db2 keyword table, whose words are hidden, so until
 * the lexer can spell them every type name reaches this rule as an identifier and is read as a
 * user-defined type.
 */
using Parser.Base;
using Parser.Db2;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
    private bool ParseDataType(out DataTypeNode result)
    {
        result = new DataTypeNode(LookAheadToken.TextRange);
        var kind = CurrentTokenId();
        switch (kind)
        {
            case TokenId.Smallint: Advance(); result.SetDataType(DataType.SmallInt); break;
            case TokenId.Integer:
            case TokenId.Int: Advance(); result.SetDataType(DataType.Int); break;
            case TokenId.Bigint: Advance(); result.SetDataType(DataType.BigInt); break;
            case TokenId.Real: Advance(); result.SetDataType(DataType.Real); break;
            case TokenId.Boolean: Advance(); result.SetDataType(DataType.Boolean); break;
            case TokenId.Date: Advance(); result.SetDataType(DataType.Date); break;
            case TokenId.Xml: Advance(); result.SetDataType(DataType.Xml); break;
            case TokenId.Double:
                Advance();
                TryConsumeToken(TokenId.Precision);
                result.SetDataType(DataType.DoublePrecision);
                break;
            case TokenId.Float:
                Advance();
                result.SetDataType(DataType.Float);
                if (!ParseDb2TypeSize(result, allowScale: false)) return false;
                break;
            case TokenId.Dec:
            case TokenId.Decimal:
            case TokenId.Numeric:
                Advance();
                result.SetDataType(DataType.Numeric);
                if (!ParseDb2TypeSize(result, allowScale: true)) return false;
                break;
            case TokenId.Time:
            case TokenId.Timestamp:
                Advance();
                if (!ParseDb2TypeSize(result, allowScale: false)) return false;
                var zoned = false;
                if (CurrentTokenId() == TokenId.With)
                {
                    Advance();
                    if (!ConsumeToken(TokenId.Time) || !ConsumeToken(TokenId.Zone)) return false;
                    zoned = true;
                }
                else if (CurrentTokenId() == TokenId.Without)
                {
                    Advance();
                    if (!ConsumeToken(TokenId.Time) || !ConsumeToken(TokenId.Zone)) return false;
                }
                result.SetDataType(kind == TokenId.Time
                    ? (zoned ? DataType.TimeTz : DataType.Time)
                    : (zoned ? DataType.TimestampTz : DataType.Timestamp));
                break;
            case TokenId.Char:
            case TokenId.Character:
                Advance();
                if (TryConsumeToken(TokenId.Varying))
                    result.SetDataType(DataType.Varchar);
                else if (CurrentTokenId() == TokenId.Large)
                {
                    Advance();
                    if (!ConsumeToken(TokenId.Object)) return false;
                    result.SetDataType(DataType.Clob);
                }
                else
                    result.SetDataType(DataType.Char);
                if (!ParseDb2TypeSize(result, allowScale: false)) return false;
                SkipForBitData();
                break;
            case TokenId.Varchar:
                Advance();
                result.SetDataType(DataType.Varchar);
                if (!ParseDb2TypeSize(result, allowScale: false)) return false;
                SkipForBitData();
                break;
            case TokenId.Long:
                Advance();
                if (TryConsumeToken(TokenId.Vargraphic))
                    result.SetDataType(DataType.LongVargraphic);
                else if (ConsumeToken(TokenId.Varchar))
                    result.SetDataType(DataType.LongVarchar);
                else
                    return false;
                SkipForBitData();
                break;
            case TokenId.Graphic:
                Advance();
                result.SetDataType(DataType.Graphics);
                if (!ParseDb2TypeSize(result, allowScale: false)) return false;
                break;
            case TokenId.Vargraphic:
                Advance();
                result.SetDataType(DataType.VarGraphics);
                if (!ParseDb2TypeSize(result, allowScale: false)) return false;
                break;
            case TokenId.Binary:
                Advance();
                if (TryConsumeToken(TokenId.Varying))
                    result.SetDataType(DataType.VarByte);
                else if (CurrentTokenId() == TokenId.Large)
                {
                    Advance();
                    if (!ConsumeToken(TokenId.Object)) return false;
                    result.SetDataType(DataType.Blob);
                }
                else
                    result.SetDataType(DataType.Byte);
                if (!ParseDb2TypeSize(result, allowScale: false)) return false;
                break;
            case TokenId.Varbinary:
                Advance();
                result.SetDataType(DataType.VarByte);
                if (!ParseDb2TypeSize(result, allowScale: false)) return false;
                break;
            case TokenId.Blob:
            case TokenId.Clob:
            case TokenId.Dbclob:
                Advance();
                result.SetDataType(kind switch
                {
                    TokenId.Blob => DataType.Blob,
                    TokenId.Clob => DataType.Clob,
                    _ => DataType.DbClob,
                });
                if (!ParseDb2TypeSize(result, allowScale: false)) return false;
                break;
            default:
                if (kind != TokenId.Identifier && kind != TokenId.QuotedIdentifier)
                    return false;
                // A user-defined (distinct) type: [schema.]name.
                Advance();
                while (CurrentTokenId() == TokenId.Dot)
                {
                    Advance();
                    if (CurrentTokenId() is not (TokenId.Identifier or TokenId.QuotedIdentifier)) return false;
                    Advance();
                }
                result.SetDataType(DataType.UserDefinedType);
                break;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// An optional "(n [K|M|G|CODEUNITS16|CODEUNITS32|OCTETS])" or "(p, s)": the first number is
    /// the precision and the second the scale.
    /// </summary>
    private bool ParseDb2TypeSize(DataTypeNode type, bool allowScale)
    {
        if (CurrentTokenId() != TokenId.OpenParen)
            return true;
        Advance();
        if (CurrentTokenId() != TokenId.IntegerLiteral) return false;
        Advance();
        type.Precision = new IntegerLiteralNode2(TokenText, Token.TextRange);
        if (CurrentTokenId() == TokenId.Identifier)
        {
            // A unit after the length, spelled as a PrecisionUnitType member name (K, M, G,
            // CODEUNITS16, CODEUNITS32); any other word (OCTETS) keeps the default.
            var word = TokenTextOf(LookAheadToken);
            var unit = System.Enum.TryParse(word, ignoreCase: true, out PrecisionUnitType parsed) && !int.TryParse(word, out _)
                ? parsed
                : PrecisionUnitType.Invalid;
            Advance();
            type.SetPrecisionUnit(unit);
        }
        if (allowScale && CurrentTokenId() == TokenId.Comma)
        {
            Advance();
            if (CurrentTokenId() != TokenId.IntegerLiteral) return false;
            Advance();
            type.Scale = new IntegerLiteralNode2(TokenText, Token.TextRange);
        }
        return ConsumeToken(TokenId.CloseParen);
    }

    /// <summary>FOR BIT DATA after a character type; the node has no place for it.</summary>
    private void SkipForBitData()
    {
        if (CurrentTokenId() == TokenId.For && IsSecondTokenId(TokenId.Bit))
        {
            Advance();
            Advance();
            TryConsumeToken(TokenId.Data);
        }
    }

    private string TokenTextOf(Token token) => Lex.GetText(token.TextRange);
}
