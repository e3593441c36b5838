/*
 * The data type rule of TeradataSemanticParser, written from its callers: column definitions,
 * CAST targets, parameters and return types all read a type into a DataTypeNode2. A type starts
 * with a type keyword (the set GetParseTable28 marks) or, for a user-defined type, with a name.
 * Length, precision and scale are kept as IntegerLiteralNode children; a LOB length may carry a
 * K, M or G unit; TIME and TIMESTAMP take WITH TIME ZONE; INTERVAL takes its start field, an
 * optional precision and an optional TO field; PERIOD takes its element type in parentheses.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>
    /// Dispatches on the look-ahead token and consumes the whole type. It returns false at the
    /// first token that does not fit, and leaves the partly filled node in result. On success the
    /// node spans from the first type token to the last consumed one.
    /// </summary>
    private bool ParseDataType(out DataTypeNode2 result)
    {
        // The node is created before anything is consumed, so its range begins at the type keyword
        // or at the first part of a user-defined type name.
        result = new DataTypeNode2(LookAheadToken.TextRange);
        // The kind is captured before Advance, so later branches can still tell TIME from
        // TIMESTAMP and BLOB from CLOB after the keyword is consumed.
        var kind = PeekTokenKind();
        switch (kind)
        {
            case TokenId.Byteint: Advance(); result.SetDataType(DataType.ByteInt); break;
            case TokenId.Smallint: Advance(); result.SetDataType(DataType.SmallInt); break;
            case TokenId.Integer:
            case TokenId.Int: Advance(); result.SetDataType(DataType.Int); break;
            case TokenId.Bigint: Advance(); result.SetDataType(DataType.BigInt); break;
            case TokenId.Real: Advance(); result.SetDataType(DataType.Real); break;
            case TokenId.Double:
                Advance();
                // DOUBLE must be followed by PRECISION. It gives the same Float type as FLOAT, but
                // no size is read after it.
                if (!ExpectToken(TokenId.Precision)) return false;
                result.SetDataType(DataType.Float);
                break;
            case TokenId.Float:
                Advance();
                result.SetDataType(DataType.Float);
                // FLOAT(n) stores n as Precision because isLength is false, and a comma is
                // rejected because no scale is allowed.
                if (!ParseTypeSize(result, allowScale: false, allowUnit: false)) return false;
                break;
            case TokenId.Dec:
            case TokenId.Decimal:
            case TokenId.Numeric:
            case TokenId.Number:
                Advance();
                result.SetDataType(DataType.Numeric);
                // DECIMAL(10, 2) sets Precision to 10 and Scale to 2. DECIMAL with no parentheses
                // leaves both unset.
                if (!ParseTypeSize(result, allowScale: true, allowUnit: false)) return false;
                break;
            case TokenId.Date: Advance(); result.SetDataType(DataType.Date); break;
            case TokenId.Time:
            case TokenId.Timestamp:
                Advance();
                // The size is read before WITH TIME ZONE, so TIME(6) WITH TIME ZONE sets Precision
                // to 6 and then TimeTz. This method reads no size after the zone clause.
                if (!ParseTypeSize(result, allowScale: false, allowUnit: false)) return false;
                var zoned = ParseWithTimeZone();
                // A null result means WITH TIME was read without ZONE, which fails the whole type.
                if (zoned is null) return false;
                result.SetDataType(kind == TokenId.Time
                    ? (zoned.Value ? DataType.TimeTz : DataType.Time)
                    : (zoned.Value ? DataType.TimestampTz : DataType.Timestamp));
                break;
            case TokenId.Char:
            case TokenId.Character:
                Advance();
                // CHAR VARYING is read as VarChar. The size comes after VARYING, so CHAR
                // VARYING(10) sets Length to 10.
                if (PeekTokenKind() == TokenId.Varying)
                {
                    Advance();
                    result.SetDataType(DataType.VarChar);
                }
                else
                {
                    result.SetDataType(DataType.Char);
                }
                // For string and byte types the number goes to Length, not Precision.
                if (!ParseTypeSize(result, allowScale: false, allowUnit: false, isLength: true)) return false;
                break;
            case TokenId.Varchar:
                Advance();
                result.SetDataType(DataType.VarChar);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: false, isLength: true)) return false;
                break;
            case TokenId.Long:
                Advance();
                // After LONG, only VARGRAPHIC or VARCHAR is accepted, and neither form reads a
                // size.
                if (PeekTokenKind() == TokenId.Vargraphic)
                {
                    Advance();
                    result.SetDataType(DataType.LongVargraphic);
                }
                else
                {
                    if (!ExpectToken(TokenId.Varchar)) return false;
                    result.SetDataType(DataType.LongVarchar);
                }
                break;
            case TokenId.Byte:
                Advance();
                result.SetDataType(DataType.Byte);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: false, isLength: true)) return false;
                break;
            case TokenId.Varbyte:
                Advance();
                result.SetDataType(DataType.VarByte);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: false, isLength: true)) return false;
                break;
            case TokenId.Graphic:
                Advance();
                result.SetDataType(DataType.Graphics);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: false, isLength: true)) return false;
                break;
            case TokenId.Vargraphic:
                Advance();
                result.SetDataType(DataType.VarGraphics);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: false, isLength: true)) return false;
                break;
            case TokenId.Blob:
            case TokenId.Clob:
                Advance();
                result.SetDataType(kind == TokenId.Blob ? DataType.Blob : DataType.Clob);
                // BLOB and CLOB allow a unit after the length, so BLOB(2 M) sets Length to 2 and
                // then records the unit.
                if (!ParseTypeSize(result, allowScale: false, allowUnit: true, isLength: true)) return false;
                break;
            case TokenId.Binary:
                // BINARY LARGE OBJECT is the long form of BLOB.
                Advance();
                // The || short-circuits, so when LARGE is missing, OBJECT is never checked.
                if (!ExpectToken(TokenId.Large) || !ExpectToken(TokenId.Object)) return false;
                result.SetDataType(DataType.Blob);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: true, isLength: true)) return false;
                break;
            case TokenId.Json:
                Advance();
                result.SetDataType(DataType.Json);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: true, isLength: true)) return false;
                break;
            case TokenId.Xml:
            case TokenId.Xmltype:
                Advance();
                result.SetDataType(DataType.Xml);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: true, isLength: true)) return false;
                break;
            case TokenId.St_Geometry:
                Advance();
                result.SetDataType(DataType.StGeometry);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: true, isLength: true)) return false;
                break;
            case TokenId.St_Geography:
                Advance();
                result.SetDataType(DataType.StGeography);
                if (!ParseTypeSize(result, allowScale: false, allowUnit: true, isLength: true)) return false;
                break;
            case TokenId.Mbr:
                Advance();
                result.SetDataType(DataType.StMbr);
                // MBR takes no size, so parentheses after it are left for the caller.
                break;
            case TokenId.Interval:
                Advance();
                result.SetDataType(DataType.Interval);
                if (!ParseIntervalQualifier(result)) return false;
                break;
            case TokenId.Period:
                Advance();
                result.SetDataType(DataType.Period);
                if (!ExpectToken(TokenId.OpenParen)) return false;
                // The element type writes its precision and zone into this same PERIOD node.
                // PERIOD(TIMESTAMP(3)) therefore sets this node's Precision to 3.
                if (!ParsePeriodElementType(result)) return false;
                if (!ExpectToken(TokenId.CloseParen)) return false;
                break;
            default:
                // Anything else that can name an object is a user-defined type.
                if (kind != TokenId.Identifier && kind != TokenId.QuotedIdentifier && !IsPlainColumnName())
                    return false;
                if (!ParseObjectName(out QualifiedNameExpression typeName)) return false;
                result.SetDataType(DataType.UserDefined);
                // The user-defined type keeps its possibly qualified name in Options, not in a
                // separate name field.
                result.Options = typeName;
                break;
        }

        // Token is the last consumed token, so the end offset covers any size, zone or closing
        // parenthesis.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads an optional "(n)", "(p, s)" or, for LOB types, "(n K|M|G)". The first number is the
    /// length of a string or LOB type and the precision of a numeric or time type.
    /// </summary>
    private bool ParseTypeSize(DataTypeNode2 type, bool allowScale, bool allowUnit, bool isLength = false)
    {
        // With no "(" nothing is consumed or set and the call succeeds, so every size is optional
        // to the callers.
        if (PeekTokenKind() != TokenId.OpenParen)
            return true;
        Advance();
        // The star path stores nothing, so Length and Precision both stay unset. The path does not
        // check which type called.
        if (PeekTokenKind() == TokenId.Multiplication)
        {
            // NUMBER(*) and NUMBER(*, s) leave the precision open.
            Advance();
        }
        else
        {
            if (!ExpectToken(TokenId.IntegerLiteral)) return false;
            var size = new IntegerLiteralNode(TokenText, Token.TextRange);
            // isLength decides the field. CHAR(20) sets Length to 20, while TIME(6) sets Precision
            // to 6.
            if (isLength)
                type.Length = size;
            else
                type.Precision = size;
        }
        // The unit is read after the number and before any scale. When ReadPrecisionUnit gives
        // Invalid, no unit is set on the node.
        if (allowUnit)
        {
            var unit = ReadPrecisionUnit();
            if (unit != PrecisionUnitType.Invalid)
                type.SetPrecisionUnit(unit);
        }
        // A comma counts as a scale only when allowScale is set. Otherwise it stays in place, and
        // CHAR(10, 2) then fails at the closing parenthesis.
        if (allowScale && PeekTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ExpectToken(TokenId.IntegerLiteral)) return false;
            type.Scale = new IntegerLiteralNode(TokenText, Token.TextRange);
        }
        return ExpectToken(TokenId.CloseParen);
    }

    /// <summary>
    /// Reads an optional WITH TIME ZONE and tells whether it was there; null when WITH TIME is not
    /// followed by ZONE.
    /// </summary>
    private bool? ParseWithTimeZone()
    {
        // Both WITH and TIME must be present before anything is consumed. A WITH that starts some
        // other clause is left for the caller, and the result is "not zoned".
        if (!IsCurrentTokenPair(TokenId.With, TokenId.Time))
            return false;
        Advance();
        Advance();
        // After WITH TIME has been consumed there is no going back, so a missing ZONE gives null
        // rather than false.
        return ExpectToken(TokenId.Zone) ? true : null;
    }

    /// <summary>
    /// The field list of an INTERVAL type: a start field with an optional precision, then an
    /// optional TO and end field (SECOND may take its fraction precision).
    /// </summary>
    private bool ParseIntervalQualifier(DataTypeNode2 type)
    {
        var start = ReadIntervalField();
        // A missing field keyword fails the interval. ReadIntervalField has then consumed nothing.
        if (start == IntervalRestrictionType.None) return false;
        // Only a SECOND start field may take a scale. INTERVAL SECOND(4, 2) sets Precision to 4
        // and Scale to 2, while INTERVAL DAY(2, 1) fails at the comma.
        if (!ParseTypeSize(type, allowScale: start == IntervalRestrictionType.Second, allowUnit: false)) return false;
        var restriction = start;
        if (PeekTokenKind() == TokenId.To)
        {
            Advance();
            var end = ReadIntervalField();
            // Only the seven listed start and end pairs are valid. YEAR TO DAY, MONTH TO YEAR, or
            // TO with no field keyword after it all map to None.
            restriction = (start, end) switch
            {
                (IntervalRestrictionType.Year, IntervalRestrictionType.Month) => IntervalRestrictionType.YearToMonth,
                (IntervalRestrictionType.Day, IntervalRestrictionType.Hour) => IntervalRestrictionType.DayToHour,
                (IntervalRestrictionType.Day, IntervalRestrictionType.Minute) => IntervalRestrictionType.DayToMinute,
                (IntervalRestrictionType.Day, IntervalRestrictionType.Second) => IntervalRestrictionType.DayToSecond,
                (IntervalRestrictionType.Hour, IntervalRestrictionType.Minute) => IntervalRestrictionType.HourToMinute,
                (IntervalRestrictionType.Hour, IntervalRestrictionType.Second) => IntervalRestrictionType.HourToSecond,
                (IntervalRestrictionType.Minute, IntervalRestrictionType.Second) => IntervalRestrictionType.MinuteToSecond,
                _ => IntervalRestrictionType.None,
            };
            if (restriction == IntervalRestrictionType.None) return false;
            // The fraction precision of an end SECOND goes to Scale. DAY(2) TO SECOND(3) sets
            // Precision to 2 and Scale to 3.
            if (end == IntervalRestrictionType.Second && PeekTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ExpectToken(TokenId.IntegerLiteral)) return false;
                type.Scale = new IntegerLiteralNode(TokenText, Token.TextRange);
                if (!ExpectToken(TokenId.CloseParen)) return false;
            }
        }
        // Without TO, the restriction is just the start field, for example Month for INTERVAL
        // MONTH.
        type.SetIntervalRestriction(restriction);
        return true;
    }

    private IntervalRestrictionType ReadIntervalField()
    {
        var field = PeekTokenKind() switch
        {
            TokenId.Year => IntervalRestrictionType.Year,
            TokenId.Month => IntervalRestrictionType.Month,
            TokenId.Day => IntervalRestrictionType.Day,
            TokenId.Hour => IntervalRestrictionType.Hour,
            TokenId.Minute => IntervalRestrictionType.Minute,
            TokenId.Second => IntervalRestrictionType.Second,
            _ => IntervalRestrictionType.None,
        };
        // The token is consumed only when it names a field, so a None result leaves the stream
        // where it was.
        if (field != IntervalRestrictionType.None)
            Advance();
        return field;
    }

    /// <summary>The element type of PERIOD(...): DATE, TIME[(n)] or TIMESTAMP[(n)], each with an optional WITH TIME ZONE.</summary>
    private bool ParsePeriodElementType(DataTypeNode2 type)
    {
        var kind = PeekTokenKind();
        // DATE as an element type takes no size and no zone.
        if (kind == TokenId.Date)
        {
            Advance();
            type.SetPeriodType(PeriodType.Date);
            return true;
        }
        // Any other element keyword fails without consuming, and ParseDataType then returns false
        // before the closing parenthesis.
        if (kind != TokenId.Time && kind != TokenId.Timestamp)
            return false;
        Advance();
        // The element precision is stored on the PERIOD node itself, because the same node is
        // passed down.
        if (!ParseTypeSize(type, allowScale: false, allowUnit: false)) return false;
        var zoned = ParseWithTimeZone();
        if (zoned is null) return false;
        type.SetPeriodType(kind == TokenId.Time
            ? (zoned.Value ? PeriodType.TimeTz : PeriodType.Time)
            : (zoned.Value ? PeriodType.TimestampTz : PeriodType.Timestamp));
        return true;
    }
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// CAST(expression AS data type [attributes]) or CAST(expression AS attributes), as in
    /// CAST(d AS FORMAT 'YYYY-MM-DD'): the operand goes to Operand, the type to Suffix and the
    /// attributes (FORMAT, TITLE, NAMED, ...) to Items.
    /// </summary>
    private bool TryParseLoadClause(out ExpressionWithList cast)
    {
        cast = new ExpressionWithList(LookAheadToken.TextRange);
        // The || short-circuits, so when CAST is missing, the parenthesis is not checked.
        if (!ExpectToken(TokenId.Cast) || !ExpectToken(TokenId.OpenParen)) return false;
        if (!ParseOrExpression(out Parser.Teradata.Ast.Expression operand)) return false;
        cast.Operand = operand;
        if (!ExpectToken(TokenId.As)) return false;
        // A data type is read unless the token after AS starts a column option. CHARACTER is read
        // as a type even when IsColumnOptionStart accepts it.
        if (!IsColumnOptionStart() || IsCurrentToken(TokenId.Character))
        {
            if (!ParseDataType(out DataTypeNode2 type)) return false;
            cast.Suffix = type;
        }
        // Commas between attributes are optional. A comma not followed by a valid option makes
        // ParseColumnOption fail, which fails the CAST.
        while (PeekTokenKind() == TokenId.Comma || IsColumnOptionStart())
        {
            if (PeekTokenKind() == TokenId.Comma)
                Advance();
            if (!ParseColumnOption(out ColumnDefinition3 attribute)) return false;
            cast.Items.Add(attribute);
        }
        // The operand, type and attributes must all be used up before the closing parenthesis.
        // Anything left over fails here.
        if (!ExpectToken(TokenId.CloseParen)) return false;
        cast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// TRANSLATE(expression USING conversion [WITH ERROR]): a function call named TRANSLATE whose
    /// one argument is the expression; the conversion name stays in the source.
    /// </summary>
    private bool ParseTranslateExpression(out ExtractFunctionExpression function)
    {
        function = new ExtractFunctionExpression(LookAheadToken.TextRange);
        // This consumes the TRANSLATE keyword, and the next line takes its text and range as the
        // function name.
        Advance();
        function.Name = new QualifiedNameExpression(new IdentifierNode(TokenText, Token.TextRange));
        if (!ExpectToken(TokenId.OpenParen)) return false;
        if (!ParseOrExpression(out Parser.Teradata.Ast.Expression argument)) return false;
        function.Arguments.Add(argument);
        if (!ExpectToken(TokenId.Using)) return false;
        // The conversion name is parsed only to consume it, and is not stored on the node.
        if (!ParseObjectName(out IdentifierNode _)) return false;
        // WITH must be followed by ERROR. WITH ERROR leaves no trace on the node.
        if (IsCurrentToken(TokenId.With))
        {
            Advance();
            if (!ExpectToken(TokenId.Error)) return false;
        }
        if (!ExpectToken(TokenId.CloseParen)) return false;
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CASE_N(condition, ... [, NO CASE [OR UNKNOWN] | , UNKNOWN]): each condition, NO CASE and
    /// UNKNOWN becomes one CaseNItem.
    /// </summary>
    private bool TryParseCaseNList(out ListExpressionNode list)
    {
        list = new ListExpressionNode(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Case_N) || !ExpectToken(TokenId.OpenParen)) return false;
        do
        {
            // Each pass adds one item, so a nonzero count means the loop condition has just seen a
            // comma, and that comma is consumed here.
            if (list.Items.Count > 0)
                Advance(); // the comma
            var item = new CaseNItem(LookAheadToken.TextRange);
            // NO is tested together with CASE, so a condition that begins with some other NO form
            // goes to the expression branch.
            if (IsCurrentTokenPair(TokenId.No, TokenId.Case))
            {
                Advance();
                Advance();
                item.SetCaseNItemType(CaseNItemType.NoCase);
                // OR UNKNOWN is consumed but not recorded, so NO CASE and NO CASE OR UNKNOWN give
                // the same item type.
                if (IsCurrentTokenPair(TokenId.Or, TokenId.Unknown))
                {
                    Advance();
                    Advance();
                }
            }
            else if (IsCurrentToken(TokenId.Unknown))
            {
                Advance();
                item.SetCaseNItemType(CaseNItemType.Unknown);
            }
            else
            {
                // A plain condition is stored in Clause. The NO CASE and UNKNOWN items leave
                // Clause unset.
                if (!ParseOrExpression(out Parser.Teradata.Ast.Expression condition)) return false;
                item.Clause = condition;
                item.SetCaseNItemType(CaseNItemType.Expression);
            }
            item.EndOffset = Token.EndOffset;
            list.Items.Add(item);
        }
        while (PeekTokenKind() == TokenId.Comma);
        if (!ExpectToken(TokenId.CloseParen)) return false;
        list.EndOffset = Token.EndOffset;
        return true;
    }
}
