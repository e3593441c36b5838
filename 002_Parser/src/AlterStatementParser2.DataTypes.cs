/*
 * Turns the tokens at the current position into a data-type node or a type-name node, and parses
 * the options of a table consistency check. Each method returns false as soon as the tokens ahead
 * do not fit, and true once the whole construct has been consumed. ParseDataType sets the resolved
 * DataType on the node it builds and attaches size literals as child nodes. ParseTypeName only
 * checks and consumes a type name and keeps its text. All three methods read and advance the
 * shared lookahead state of the base parser, so tokens they consume stay consumed when they return
 * false. Each method's result ends at the last token it consumed.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Tries three routes in order. First come the Cursor, Double and Table keywords. Next come
    /// other type keywords admitted by DataTypeTokenFlags. Last come identifiers, checked first by
    /// AheadIsDataTypeName and then by NameTokenFlags or AheadIsIdentifier. Any route may be
    /// followed by the shared size block at the end. Returns false with e only partly filled
    /// whenever a required token is missing or a name does not resolve to a known type.
    /// </summary>
    private bool ParseDataType(out DataTypeReference e)
    {
        Token lookItem = this.LookAheadToken;
        // The node starts at the text range of the first type token, before anything is consumed.
        // Because e is assigned here, the out parameter is set on every false return as well.
        e = new DataTypeReference(lookItem.TextRange);
        switch (this.GetLookAheadTokenKind())
        {
            case Parser.TSQL.Base.TokenId.Cursor:
                this.Advance();
                e.SetDataType(Parser.TSQL.Base.DataType.Cursor);
                break;
            // Double alone is not enough here: the next token must be the one with id 1302, and
            // TryConsumeToken consumes it. Only then is the type recorded as Float, so a bare
            // Double keyword fails this route.
            case Parser.TSQL.Base.TokenId.Double:
                this.Advance();
                if (!this.TryConsumeToken((TokenId)1302))
                    return false;
                e.SetDataType(Parser.TSQL.Base.DataType.Float);
                break;
            case Parser.TSQL.Base.TokenId.Table:
                this.Advance();
                e.SetDataType(Parser.TSQL.Base.DataType.Table);
                break;
            default:
                // DataTypeTokenFlags is indexed by the lookahead token's Id, and a nonzero entry
                // admits the token to the keyword switch. A token kind that is listed in the
                // switch but has a zero entry never reaches it and goes on to the identifier
                // routes below.
                if (DataTypeTokenFlags[(int)this.LookAheadToken.Id] != 0)
                {
                    switch (this.GetLookAheadTokenKind())
                    {
                        case Parser.TSQL.Base.TokenId.Bigint:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.BigInt);
                            break;
                        // Dec and Decimal both produce Decimal, but only when DecimalTypeTokens
                        // also has a nonzero entry for this token. Otherwise the method returns
                        // false without consuming anything.
                        case Parser.TSQL.Base.TokenId.Dec:
                        case Parser.TSQL.Base.TokenId.Decimal:
                            {
                                if (DecimalTypeTokens[(int)this.LookAheadToken.Id] != 0) { this.Advance(); } else { return false; }
                                e.SetDataType(Parser.TSQL.Base.DataType.Decimal); break;
                            }
                        // Numeric is consumed by TryConsumeToken with id 1217, not by Advance. If
                        // that call fails, the method returns false and the type is never set.
                        case Parser.TSQL.Base.TokenId.Numeric:
                            if (!this.TryConsumeToken((TokenId)1217))
                                return false;
                            e.SetDataType(Parser.TSQL.Base.DataType.Numeric);
                            break;
                        // Int and Integer both map to Int, with the same extra flag-table check as
                        // the decimal case, here against IntTypeTokens.
                        case Parser.TSQL.Base.TokenId.Int:
                        case Parser.TSQL.Base.TokenId.Integer:
                            {
                                if (IntTypeTokens[(int)this.LookAheadToken.Id] != 0) { this.Advance(); } else { return false; }
                                e.SetDataType(Parser.TSQL.Base.DataType.Int); break;
                            }
                        case Parser.TSQL.Base.TokenId.Smallint:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.SmallInt);
                            break;
                        case Parser.TSQL.Base.TokenId.Tinyint:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.TinyInt);
                            break;
                        case Parser.TSQL.Base.TokenId.Money:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Money);
                            break;
                        case Parser.TSQL.Base.TokenId.Smallmoney:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.SmallMoney);
                            break;
                        case Parser.TSQL.Base.TokenId.Bit:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Bit);
                            break;
                        case Parser.TSQL.Base.TokenId.Float:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Float);
                            break;
                        case Parser.TSQL.Base.TokenId.Real:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Real);
                            break;
                        case Parser.TSQL.Base.TokenId.Datetime:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.DateTime);
                            break;
                        case Parser.TSQL.Base.TokenId.Smalldatetime:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.SmallDateTime);
                            break;
                        case Parser.TSQL.Base.TokenId.Datetime2:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.DateTime2);
                            break;
                        case Parser.TSQL.Base.TokenId.Date:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Date);
                            break;
                        case Parser.TSQL.Base.TokenId.Time:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Time);
                            break;
                        case Parser.TSQL.Base.TokenId.Text:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Text);
                            break;
                        case Parser.TSQL.Base.TokenId.Datetimeoffset:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.DateTimeOffset);
                            break;
                        case Parser.TSQL.Base.TokenId.Hierarchyid:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.HierarchyId);
                            break;
                        case Parser.TSQL.Base.TokenId.Geometry:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Geometry);
                            break;
                        case Parser.TSQL.Base.TokenId.Geography:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Geography);
                            break;
                        // CHAR followed by VARYING is turned into Varchar. The second Advance
                        // consumes VARYING, so the pair is treated as one type and no length is
                        // read in this case.
                        case Parser.TSQL.Base.TokenId.Char:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Char);
                            if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Varying)
                            {
                                this.Advance();
                                e.SetDataType(Parser.TSQL.Base.DataType.Varchar);
                            }

                            break;
                        // CHARACTER follows the same rule as CHAR, and CHARACTER VARYING also
                        // becomes Varchar.
                        case Parser.TSQL.Base.TokenId.Character:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Char);
                            if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Varying)
                            {
                                this.Advance();
                                e.SetDataType(Parser.TSQL.Base.DataType.Varchar);
                            }

                            break;
                        // For VARCHAR, a following OpenParen starts an inline size. The size is
                        // either an integer literal, stored as FirstChild, or MAX, which upgrades
                        // the type to VarcharMax. Any other token inside the parentheses fails the
                        // parse.
                        case Parser.TSQL.Base.TokenId.Varchar:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Varchar);
                            if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                            {
                                this.Advance();
                                TokenId sizeId = this.GetLookAheadTokenKind();
                                switch (sizeId)
                                {
                                    case Parser.TSQL.Base.TokenId.IntegerLiteral:
                                        NumericLiteral mod;
                                        // ParseNameLiteral both parses and consumes the integer
                                        // literal. On failure nothing is attached and the method
                                        // returns false.
                                        if (!this.ParseNameLiteral(out mod))
                                            return false;
                                        e.FirstChild = mod;
                                        break;
                                    // MAX carries no literal, so FirstChild stays unset and the
                                    // length is expressed only by the VarcharMax type.
                                    case Parser.TSQL.Base.TokenId.Max:
                                        this.Advance();
                                        e.SetDataType(Parser.TSQL.Base.DataType.VarcharMax);
                                        break;
                                    default:
                                        return false;

                                }

                                // The size must be followed by the token with id 5. Without it the
                                // method returns false even though the type and size were already
                                // recorded on e.
                                if (!this.TryConsumeToken((TokenId)5))
                                    return false;
                            }

                            break;
                        // NCHAR has no inline size handling. Any size after it can only come
                        // through the shared size block at the end of the method, which depends on
                        // the size format of NChar.
                        case Parser.TSQL.Base.TokenId.Nchar:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.NChar);
                            break;
                        // NVARCHAR works like VARCHAR: an inline integer literal becomes
                        // FirstChild, and MAX turns the type into NVarcharMax.
                        case Parser.TSQL.Base.TokenId.Nvarchar:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.NVarchar);
                            if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                            {
                                this.Advance();
                                TokenId sizeId = this.GetLookAheadTokenKind();
                                switch (sizeId)
                                {
                                    case Parser.TSQL.Base.TokenId.IntegerLiteral:
                                        NumericLiteral mod;
                                        if (!this.ParseNameLiteral(out mod))
                                            return false;
                                        e.FirstChild = mod;
                                        break;
                                    case Parser.TSQL.Base.TokenId.Max:
                                        this.Advance();
                                        e.SetDataType(Parser.TSQL.Base.DataType.NVarcharMax);
                                        break;
                                    default:
                                        return false;

                                }

                                if (!this.TryConsumeToken((TokenId)5))
                                    return false;
                            }

                            break;
                        case Parser.TSQL.Base.TokenId.Ntext:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.NText);
                            break;
                        case Parser.TSQL.Base.TokenId.Binary:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Binary);
                            break;
                        // VARBINARY uses the same inline size rule, and MAX maps to VarBinaryMax.
                        case Parser.TSQL.Base.TokenId.Varbinary:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.VarBinary);
                            if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                            {
                                this.Advance();
                                TokenId sizeId = this.GetLookAheadTokenKind();
                                switch (sizeId)
                                {
                                    case Parser.TSQL.Base.TokenId.IntegerLiteral:
                                        NumericLiteral mod;
                                        if (!this.ParseNameLiteral(out mod))
                                            return false;
                                        e.FirstChild = mod;
                                        break;
                                    case Parser.TSQL.Base.TokenId.Max:
                                        this.Advance();
                                        e.SetDataType(Parser.TSQL.Base.DataType.VarBinaryMax);
                                        break;
                                    default:
                                        return false;

                                }

                                if (!this.TryConsumeToken((TokenId)5))
                                    return false;
                            }

                            break;
                        case Parser.TSQL.Base.TokenId.Image:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.Image);
                            break;
                        // The TIMESTAMP keyword is recorded as TimeStampRowId, not as a date or
                        // time type.
                        case Parser.TSQL.Base.TokenId.Timestamp:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.TimeStampRowId);
                            break;
                        case Parser.TSQL.Base.TokenId.Sql_Variant:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.SqlVariant);
                            break;
                        case Parser.TSQL.Base.TokenId.Uniqueidentifier:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.UniqueIdentifier);
                            break;
                        case Parser.TSQL.Base.TokenId.Sysname:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.SysName);
                            break;
                        case Parser.TSQL.Base.TokenId.Rowversion:
                            this.Advance();
                            e.SetDataType(Parser.TSQL.Base.DataType.RowVersion);
                            break;
                        // A token with a nonzero DataTypeTokenFlags entry but no case here fails
                        // the parse. It does not fall back to the identifier routes.
                        default:
                            return false;

                    }
                }
                else if (this.AheadIsDataTypeName())
                {
                    // This route reads one identifier and maps its text to a built-in type. It
                    // accepts type names that did not come through as keyword tokens.
                    SimpleName schema;
                    if (!this.ParseIdentifier(out schema))
                        return false;
                    // newValue refers to the same object as e, so every SetDataType below changes
                    // e. That is why the checks after the switch read e.
                    DataTypeReference newValue = e;
                    // Matching is case-insensitive through ToLowerInvariant. For example,
                    // "NVarChar" becomes "nvarchar" and selects NVarchar.
                    switch (schema.Name.ToLowerInvariant())
                    {
                        case "table":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Table);
                            break;
                        case "cursor":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Cursor);
                            break;
                        case "float":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Float);
                            break;
                        case "bigint":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.BigInt);
                            break;
                        case "decimal":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Decimal);
                            break;
                        case "dec":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Decimal);
                            break;
                        case "numeric":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Numeric);
                            break;
                        case "int":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Int);
                            break;
                        case "integer":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Int);
                            break;
                        case "smallint":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.SmallInt);
                            break;
                        case "tinyint":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.TinyInt);
                            break;
                        case "money":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Money);
                            break;
                        case "smallmoney":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.SmallMoney);
                            break;
                        case "bit":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Bit);
                            break;
                        // In this route the single word "double" already means Float. No second
                        // token is required, unlike the Double keyword case above.
                        case "double":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Float);
                            break;
                        case "real":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Real);
                            break;
                        case "datetime":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.DateTime);
                            break;
                        case "smalldatetime":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.SmallDateTime);
                            break;
                        case "datetime2":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.DateTime2);
                            break;
                        case "date":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Date);
                            break;
                        case "time":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Time);
                            break;
                        case "text":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Text);
                            break;
                        case "datetimeoffset":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.DateTimeOffset);
                            break;
                        case "hierarchyid":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.HierarchyId);
                            break;
                        case "geometry":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Geometry);
                            break;
                        case "geography":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Geography);
                            break;
                        // "char" and "character" map to Char here, but no VARYING check follows in
                        // this route.
                        case "char":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Char);
                            break;
                        case "character":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Char);
                            break;
                        case "varchar":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Varchar);
                            break;
                        case "nchar":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.NChar);
                            break;
                        case "nvarchar":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.NVarchar);
                            break;
                        case "ntext":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.NText);
                            break;
                        case "binary":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Binary);
                            break;
                        case "varbinary":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.VarBinary);
                            break;
                        case "image":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Image);
                            break;
                        case "timestamp":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.TimeStampRowId);
                            break;
                        case "sql_variant":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.SqlVariant);
                            break;
                        case "uniqueidentifier":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.UniqueIdentifier);
                            break;
                        case "sysname":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.SysName);
                            break;
                        case "rowversion":
                            newValue.SetDataType(Parser.TSQL.Base.DataType.RowVersion);
                            break;
                        // An unknown name is marked Invalid, and the method then rejects it right
                        // after the switch.
                        default:
                            newValue.SetDataType(Parser.TSQL.Base.DataType.Invalid);
                            break;
                    }

                    if (e.GetDataType() == Parser.TSQL.Base.DataType.Invalid)
                        return false;
                    // Only Varchar, NVarchar and VarBinary get an inline size in this route. The
                    // three blocks repeat the keyword-route logic of literal or MAX, followed by
                    // the token with id 5.
                    if (e.GetDataType() == Parser.TSQL.Base.DataType.Varchar && this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                    {
                        this.Advance();
                        TokenId sizeId = this.GetLookAheadTokenKind();
                        switch (sizeId)
                        {
                            case Parser.TSQL.Base.TokenId.IntegerLiteral:
                                NumericLiteral mod;
                                if (!this.ParseNameLiteral(out mod))
                                    return false;
                                e.FirstChild = mod;
                                break;
                            case Parser.TSQL.Base.TokenId.Max:
                                this.Advance();
                                e.SetDataType(Parser.TSQL.Base.DataType.VarcharMax);
                                break;
                            default:
                                return false;

                        }

                        if (!this.TryConsumeToken((TokenId)5))
                            return false;
                    }

                    // This block runs only when the type is still NVarchar. It cannot also run for
                    // a type that the Varchar block above already changed to VarcharMax.
                    if (e.GetDataType() == Parser.TSQL.Base.DataType.NVarchar && this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                    {
                        this.Advance();
                        TokenId sizeId = this.GetLookAheadTokenKind();
                        switch (sizeId)
                        {
                            case Parser.TSQL.Base.TokenId.IntegerLiteral:
                                NumericLiteral mod;
                                if (!this.ParseNameLiteral(out mod))
                                    return false;
                                e.FirstChild = mod;
                                break;
                            case Parser.TSQL.Base.TokenId.Max:
                                this.Advance();
                                e.SetDataType(Parser.TSQL.Base.DataType.NVarcharMax);
                                break;
                            default:
                                return false;

                        }

                        if (!this.TryConsumeToken((TokenId)5))
                            return false;
                    }

                    // The VarBinary block is the last of the three. MAX turns the type into
                    // VarBinaryMax.
                    if (e.GetDataType() == Parser.TSQL.Base.DataType.VarBinary && this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                    {
                        this.Advance();
                        TokenId sizeId = this.GetLookAheadTokenKind();
                        switch (sizeId)
                        {
                            case Parser.TSQL.Base.TokenId.IntegerLiteral:
                                NumericLiteral mod;
                                if (!this.ParseNameLiteral(out mod))
                                    return false;
                                e.FirstChild = mod;
                                break;
                            case Parser.TSQL.Base.TokenId.Max:
                                this.Advance();
                                e.SetDataType(Parser.TSQL.Base.DataType.VarBinaryMax);
                                break;
                            default:
                                return false;

                        }

                        if (!this.TryConsumeToken((TokenId)5))
                            return false;
                    }
                }
                else if (NameTokenFlags[(int)this.LookAheadToken.Id] != 0 || this.AheadIsIdentifier())
                {
                    // This is the final route: a possibly multi-part name, admitted by
                    // NameTokenFlags or by AheadIsIdentifier. Its type is resolved by the static
                    // TSqlSemanticLookahead.ParseDataType, so any name that resolver accepts
                    // passes here, including UserDefined.
                    if (!this.ParseMultiPartIdentifier(out FullyQualifiedNameNode dataTypeName))
                        return false;
                    // Reads TokenText as it stands after the name is consumed. One pair of
                    // enclosing brackets or double quotes is removed before lookup. For example,
                    // "[varchar]" has length 9, and Substring(1, 7) gives "varchar".
                    e.SetDataType(TSqlSemanticLookahead.ParseDataType(Util.Helper.IsEnclosed(this.TokenText.AsSpan(), '[', ']') || Util.Helper.IsEnclosed(this.TokenText.AsSpan(), '"', '"') ? this.TokenText.Substring(1, this.TokenText.Length - 2) : this.TokenText));
                    // A name the resolver rejects ends the parse here, before any size is looked
                    // at.
                    if (e.GetDataType() == Parser.TSQL.Base.DataType.Invalid)
                        return false;
                    // An inline size is parsed only for non-UserDefined types that
                    // IsVariableLengthType accepts, and only when the token sequence with id 21 is
                    // ahead. The Advance below consumes that token.
                    if (e.GetDataType() != Parser.TSQL.Base.DataType.UserDefined && this.AheadIsTokenSequence((Parser.TSQL.Base.TokenId)21) && TSqlSemanticLookahead.IsVariableLengthType(e.GetDataType()))
                    {
                        this.Advance();
                        TokenId sizeId = this.GetLookAheadTokenKind();
                        switch (sizeId)
                        {
                            case Parser.TSQL.Base.TokenId.IntegerLiteral:
                                NumericLiteral mod;
                                if (!this.ParseNameLiteral(out mod))
                                    return false;
                                e.FirstChild = mod;
                                break;
                            case Parser.TSQL.Base.TokenId.Max:
                                this.Advance();
                                // MAX is mapped through ToMaxLengthType, so the MAX variant comes
                                // from whatever variable-length type the name resolved to.
                                e.SetDataType(TSqlSemanticLookahead.ToMaxLengthType(e.GetDataType()));
                                break;
                            default:
                                return false;

                        }

                        if (!this.TryConsumeToken((TokenId)5))
                            return false;
                    }
                }
                else
                {
                    // A token that fits none of the three routes is rejected without being
                    // consumed.
                    return false;
                }

                break;
        }

        // This shared size block runs after every route when the token with id 21 is ahead and the
        // final type's size format is not Standalone. Because it runs last, it sees the type after
        // any VARYING or MAX change above.
        if (this.AheadIsTokenSequence((Parser.TSQL.Base.TokenId)21) && TSqlSemanticLookahead.GetDataTypeSizeFormat(e.GetDataType()) != Parser.TSQL.Base.DataTypeSizeFormat.Standalone)
        {
            this.Advance();
            // The first literal always becomes FirstChild and replaces any literal an inline size
            // block attached earlier.
            if (!this.ParseNameLiteral(out NumericLiteral siz))
                return false;
            e.FirstChild = siz;
            // Only PrecisionScale types read a second literal, and only when the token with id 8
            // is ahead. For example, literals 10 and 2 end up as FirstChild and SecondChild. Other
            // formats stop after one literal.
            if (TSqlSemanticLookahead.GetDataTypeSizeFormat(e.GetDataType()) == Parser.TSQL.Base.DataTypeSizeFormat.PrecisionScale && this.AheadIsTokenSequence((Parser.TSQL.Base.TokenId)8))
            {
                this.Advance();
                if (!this.ParseNameLiteral(out NumericLiteral scal))
                    return false;
                e.SecondChild = scal;
            }

            // The block must end with the token with id 5. A missing one fails the parse even
            // though the literals are already attached.
            if (!this.TryConsumeToken((TokenId)5))
                return false;
        }

        // The node ends at the last consumed token, which may be the type keyword, the last name
        // part or the token closing a size block.
        e.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Checks that a data-type name is ahead and consumes it, without resolving a DataType or
    /// reading any size. The result holds the text and range of the last consumed token.
    /// </summary>
    private bool ParseTypeName(out SimpleName dataType)
    {
        // This first assignment keeps the out parameter set on the false return. On success it is
        // replaced near the end of the method.
        dataType = new SimpleName(this.LookAheadToken.TextRange);
        // mod receives the multi-part name only in the default branch. Its value is not used after
        // that.
        FullyQualifiedNameNode mod = null;
        switch (this.GetLookAheadTokenKind())
        {
            // Each listed keyword is accepted by consuming exactly one token. The list differs
            // from the one in ParseDataType: Xml appears here, while Cursor, Table, Dec,
            // Character, Text, Sysname and Rowversion do not. Those tokens reach the default
            // branch instead.
            case Parser.TSQL.Base.TokenId.Bigint:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Decimal:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Numeric:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Int:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Integer:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Smallint:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Tinyint:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Money:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Smallmoney:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Bit:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Float:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Real:
                {
                    this.Advance();
                    break;
                }

            // Double is accepted here as a single token. ParseDataType requires a second token
            // after it.
            case Parser.TSQL.Base.TokenId.Double:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Datetime:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Smalldatetime:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Datetime2:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Date:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Time:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Datetimeoffset:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Hierarchyid:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Geometry:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Geography:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Char:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Varchar:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Nchar:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Nvarchar:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Ntext:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Binary:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Varbinary:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Image:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Timestamp:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Sql_Variant:
                {
                    this.Advance();
                    break;
                }

            case Parser.TSQL.Base.TokenId.Uniqueidentifier:
                {
                    this.Advance();
                    break;
                }

            // Xml is accepted only by this method. In ParseDataType, the keyword switch has no Xml
            // case.
            case Parser.TSQL.Base.TokenId.Xml:
                {
                    this.Advance();
                    break;
                }

            default:
                // Names that are not keyword tokens must pass AheadIsDataTypeName, then be parsed
                // as a multi-part name and resolved to a type that is not Invalid.
                if (this.AheadIsDataTypeName())
                {
                    if (!this.ParseMultiPartIdentifier(out mod))
                        return false;
                    // Uses the same bracket and double-quote stripping as ParseDataType before
                    // calling the static resolver. The result only decides pass or fail and is not
                    // stored.
                    if (TSqlSemanticLookahead.ParseDataType(Util.Helper.IsEnclosed(this.TokenText.AsSpan(), '[', ']') || Util.Helper.IsEnclosed(this.TokenText.AsSpan(), '"', '"') ? this.TokenText.Substring(1, this.TokenText.Length - 2) : this.TokenText) == Parser.TSQL.Base.DataType.Invalid)
                        return false;
                }
                else
                {
                    return false;
                }

                break;
        }

        // Builds the node from TokenText and Token.TextRange after consumption. For a keyword,
        // that is the keyword itself, and for a multi-part name, it is whatever TokenText holds at
        // that point.
        dataType = new SimpleName(this.TokenText, this.Token.TextRange);
        dataType.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading token unconditionally, then an optional parenthesised part. That part
    /// is an expression, optionally a comma and one repair or NOINDEX option, and the token with id
    /// 5. After it may come a WITH clause with up to three further options in a fixed order. Only
    /// the expression is stored, as the node's Operand. The option tokens are consumed but not
    /// recorded.
    /// </summary>
    private bool ParseCheckTableOptions(out SingleChildNode a)
    {
        // The node's range starts at the token consumed on the next line, so the caller must
        // already know that token starts this construct.
        a = new SingleChildNode(this.LookAheadToken.TextRange);
        this.Advance();
        // Without an OpenParen the construct is just the leading token, and the method succeeds at
        // once.
        if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
        {
            this.Advance();
            SqlExpression expression;
            // ParseOrExpression parses the first item inside the parentheses. A failure there ends
            // the whole parse.
            if (!this.ParseOrExpression(out expression))
                return false;
            a.Operand = expression;
            // The comma is optional. Once it is consumed, exactly one of the four listed options
            // must follow, or the parse fails.
            if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                this.Advance();
                switch (this.GetLookAheadTokenKind())
                {
                    case Parser.TSQL.Base.TokenId.Noindex:
                        this.Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.Repair_Allow_Data_Loss:
                        this.Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.Repair_Fast:
                        this.Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.Repair_Rebuild:
                        this.Advance();
                        break;
                    default:
                        return false;

                }
            }

            // The token with id 5 is required even when no option follows the expression.
            if (!this.TryConsumeToken((TokenId)5))
                return false;
            // WITH is optional, but once it is consumed the token with id 274 must come next.
            if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
            {
                this.Advance();
                if (!this.TryConsumeToken((TokenId)274))
                    return false;
                // Each comma-led option is optional, but their order is fixed: 1183, then 1614,
                // then 846. A comma followed by any other token fails, so the same options in
                // another order are rejected.
                if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    this.Advance();
                    if (!this.TryConsumeToken((TokenId)1183))
                        return false;
                }

                if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    this.Advance();
                    if (!this.TryConsumeToken((TokenId)1614))
                        return false;
                }

                // After the third option, any further comma is left unconsumed for the caller.
                if (this.GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    this.Advance();
                    if (!this.TryConsumeToken((TokenId)846))
                        return false;
                }
            }
        }

        // The node ends at the last token consumed, whether that is the leading token, the token
        // with id 5 or the last WITH option.
        a.EndOffset = this.Token.EndOffset;
        return true;
    }
}
