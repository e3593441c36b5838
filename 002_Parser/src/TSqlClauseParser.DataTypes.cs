/*
 * Turns T-SQL type declarations, and the bracketed part of a table-check command, into syntax
 * nodes. It reads a token stream one token ahead, and each step that succeeds calls Advance or
 * TryConsumeToken. ParseDataType tries, in order: a few special keywords, the built-in type
 * keyword switch, a plain type name matched by its lowercase text, and then a possibly multipart
 * name resolved through TSqlSemanticLookahead.ParseDataType, after which it reads any trailing
 * size or precision and scale. ParseTypeName only checks that one type name follows, with no size.
 * Every method signals failure by returning false and does not rewind the tokens it has already
 * consumed.
 */
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Builds a DataTypeReference from the next tokens and returns true once a whole type,
    /// including any bracketed length, precision or scale, has been consumed. On false the out node
    /// is still set but may hold only part of the type, and the tokens read so far stay consumed.
    /// Strings with an explicit length, such as "varchar(50)", are read inside their own case,
    /// while precision and scale such as "decimal(10, 2)" are left to the shared suffix step at the
    /// end.
    /// </summary>
    private bool ParseDataType(out DataTypeReference dataType)
    {
        var token = LookAheadToken;
        // The node starts at the first type token; its end is only fixed at the end, from the last
        // consumed token, so the span covers any size suffix.
        dataType = new DataTypeReference(token.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Cursor:
                Advance();
                dataType.SetDataType(DataType.Cursor);
                break;

            // DOUBLE is only valid as the two-token form "DOUBLE PRECISION", which is stored as
            // Float; a bare DOUBLE fails here after DOUBLE has already been consumed.
            case TokenId.Double:
                Advance();
                if (!TryConsumeToken(TokenId.Precision))
                {
                    return false;
                }

                dataType.SetDataType(DataType.Float);
                break;

            case TokenId.Table:
                Advance();
                dataType.SetDataType(DataType.Table);
                break;
            
            // Anything that is not CURSOR, DOUBLE or TABLE falls into three tiers: built-in type
            // keyword tokens, names that AheadIsDataTypeName accepts, and finally a type-name
            // start token or an identifier read as a possibly multipart name.
            default:
                var builtInTypes = BuiltInTypeTokens;
                token = LookAheadToken;
                // BuiltInTypeTokens is a table indexed by token id; a nonzero entry marks a
                // keyword token this switch may handle. Any flagged id that no case below matches
                // reaches the inner default and fails rather than falling through to the
                // name-based tiers.
                if (builtInTypes[(int)token.Id] != 0)
                {
                    if (GetLookAheadTokenKind() == TokenId.Bigint)
                    {
                        Advance();
                        dataType.SetDataType(DataType.BigInt);
                        break;
                    }

                    var kind = GetLookAheadTokenKind();
                    // DECIMAL and DEC both map to Decimal, but only when DecimalTypeTokens also
                    // flags the token; otherwise the whole parse fails. Precision and scale are
                    // not read here but by the shared suffix step after the switch.
                    if (kind == TokenId.Decimal || kind == TokenId.Dec)
                    {
                        var decimalTokens = DecimalTypeTokens;
                        token = LookAheadToken;
                        if (decimalTokens[(int)token.Id] != 0)
                        {
                            Advance();
                        }
                        else
                        {
                            return false;
                        }

                        dataType.SetDataType(DataType.Decimal);
                        break;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.Numeric)
                    {
                        // The token has just been checked as Numeric, so this consume always
                        // succeeds here; precision and scale again come from the shared suffix
                        // step.
                        if (!TryConsumeToken(TokenId.Numeric))
                        {
                            return false;
                        }

                        dataType.SetDataType(DataType.Numeric);
                        break;
                    }

                    kind = GetLookAheadTokenKind();
                    // INT and INTEGER are the same type and both give Int, but only when
                    // IntTypeTokens flags the token id.
                    if (kind == TokenId.Int || kind == TokenId.Integer)
                    {
                        var intTokens = IntTypeTokens;
                        token = LookAheadToken;
                        if (intTokens[(int)token.Id] != 0)
                        {
                            Advance();
                        }
                        else
                        {
                            return false;
                        }

                        dataType.SetDataType(DataType.Int);
                        break;
                    }

                    var typeKind = GetLookAheadTokenKind();
                    switch (typeKind)
                    {
                        case TokenId.Smallint:
                            {
                                Advance();
                                dataType.SetDataType(DataType.SmallInt);
                                break;
                            }

                        case TokenId.Tinyint:
                            {
                                Advance();
                                dataType.SetDataType(DataType.TinyInt);
                                break;
                            }

                        case TokenId.Money:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Money);
                                break;
                            }

                        case TokenId.Smallmoney:
                            {
                                Advance();
                                dataType.SetDataType(DataType.SmallMoney);
                                break;
                            }

                        case TokenId.Bit:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Bit);
                                break;
                            }

                        case TokenId.Float:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Float);
                                break;
                            }

                        case TokenId.Real:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Real);
                                break;
                            }

                        case TokenId.Datetime:
                            {
                                Advance();
                                dataType.SetDataType(DataType.DateTime);
                                break;
                            }

                        case TokenId.Smalldatetime:
                            {
                                Advance();
                                dataType.SetDataType(DataType.SmallDateTime);
                                break;
                            }

                        case TokenId.Datetime2:
                            {
                                Advance();
                                dataType.SetDataType(DataType.DateTime2);
                                break;
                            }

                        case TokenId.Date:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Date);
                                break;
                            }

                        case TokenId.Time:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Time);
                                break;
                            }

                        case TokenId.Text:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Text);
                                break;
                            }

                        case TokenId.Datetimeoffset:
                            {
                                Advance();
                                dataType.SetDataType(DataType.DateTimeOffset);
                                break;
                            }

                        case TokenId.Hierarchyid:
                            {
                                Advance();
                                dataType.SetDataType(DataType.HierarchyId);
                                break;
                            }

                        case TokenId.Geometry:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Geometry);
                                break;
                            }

                        case TokenId.Geography:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Geography);
                                break;
                            }

                        // "CHAR VARYING" is promoted to Varchar once VARYING is consumed. No
                        // bracketed length is read in this case, so "CHAR VARYING(20)" gets its
                        // length, if any, from the shared suffix step, and that step cannot read
                        // MAX.
                        case TokenId.Char:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Char);
                                if (GetLookAheadTokenKind() == TokenId.Varying)
                                {
                                    Advance();
                                    dataType.SetDataType(DataType.Varchar);
                                }

                                break;
                            }

                        // CHARACTER is treated exactly like CHAR, including the VARYING promotion
                        // to Varchar.
                        case TokenId.Character:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Char);
                                if (GetLookAheadTokenKind() == TokenId.Varying)
                                {
                                    Advance();
                                    dataType.SetDataType(DataType.Varchar);
                                }

                                break;
                            }

                        // VARCHAR takes its own optional "(n)" or "(MAX)" suffix here because MAX
                        // is a keyword that the shared suffix step cannot read. For example
                        // "varchar(MAX)" ends as VarcharMax with no FirstChild, while
                        // "varchar(100)" stays Varchar with 100 as FirstChild.
                        case TokenId.Varchar:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Varchar);
                                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                                {
                                    Advance();
                                    var sizeKind = GetLookAheadTokenKind();
                                    switch (sizeKind)
                                    {
                                        // The length literal is read through ParseIdentifierToken
                                        // into a NumericLiteral and stored as the node's
                                        // FirstChild.
                                        case TokenId.IntegerLiteral:
                                            {
                                                NumericLiteral sizeVmy;
                                                if (!ParseIdentifierToken(out sizeVmy))
                                                {
                                                    return false;
                                                }

                                                dataType.FirstChild = sizeVmy;
                                                break;
                                            }

                                        case TokenId.Max:
                                            {
                                                Advance();
                                                dataType.SetDataType(DataType.VarcharMax);
                                                break;
                                            }

                                        // Any other token inside the brackets, such as a negative
                                        // sign or a name, fails the parse after "(" has already
                                        // been consumed.
                                        default:
                                            {
                                                return false;
                                            }
                                    }

                                    // The closing bracket is required; "varchar(10" fails here.
                                    if (!TryConsumeToken(TokenId.CloseParen))
                                    {
                                        return false;
                                    }
                                }

                                break;
                            }

                        // NCHAR takes no length of its own here; any "(n)" after it is read by the
                        // shared suffix step, depending on the size format of NChar.
                        case TokenId.Nchar:
                            {
                                Advance();
                                dataType.SetDataType(DataType.NChar);
                                break;
                            }

                        // NVARCHAR repeats the VARCHAR length handling, with MAX giving
                        // NVarcharMax.
                        case TokenId.Nvarchar:
                            {
                                Advance();
                                dataType.SetDataType(DataType.NVarchar);
                                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                                {
                                    Advance();
                                    var sizeKind = GetLookAheadTokenKind();
                                    switch (sizeKind)
                                    {
                                        case TokenId.IntegerLiteral:
                                            {
                                                NumericLiteral sizeN;
                                                if (!ParseIdentifierToken(out sizeN))
                                                {
                                                    return false;
                                                }

                                                dataType.FirstChild = sizeN;
                                                break;
                                            }

                                        case TokenId.Max:
                                            {
                                                Advance();
                                                dataType.SetDataType(DataType.NVarcharMax);
                                                break;
                                            }

                                        default:
                                            {
                                                return false;
                                            }
                                    }

                                    if (!TryConsumeToken(TokenId.CloseParen))
                                    {
                                        return false;
                                    }
                                }

                                break;
                            }

                        case TokenId.Ntext:
                            {
                                Advance();
                                dataType.SetDataType(DataType.NText);
                                break;
                            }

                        case TokenId.Binary:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Binary);
                                break;
                            }

                        // VARBINARY repeats the same length handling, with MAX giving
                        // VarBinaryMax.
                        case TokenId.Varbinary:
                            {
                                Advance();
                                dataType.SetDataType(DataType.VarBinary);
                                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                                {
                                    Advance();
                                    var sizeKind = GetLookAheadTokenKind();
                                    switch (sizeKind)
                                    {
                                        case TokenId.IntegerLiteral:
                                            {
                                                NumericLiteral sizeBUF;
                                                if (!ParseIdentifierToken(out sizeBUF))
                                                {
                                                    return false;
                                                }

                                                dataType.FirstChild = sizeBUF;
                                                break;
                                            }

                                        case TokenId.Max:
                                            {
                                                Advance();
                                                dataType.SetDataType(DataType.VarBinaryMax);
                                                break;
                                            }

                                        default:
                                            {
                                                return false;
                                            }
                                    }

                                    if (!TryConsumeToken(TokenId.CloseParen))
                                    {
                                        return false;
                                    }
                                }

                                break;
                            }

                        case TokenId.Image:
                            {
                                Advance();
                                dataType.SetDataType(DataType.Image);
                                break;
                            }

                        // The TIMESTAMP keyword is stored as TimeStampRowId, not as a date or time
                        // type.
                        case TokenId.Timestamp:
                            {
                                Advance();
                                dataType.SetDataType(DataType.TimeStampRowId);
                                break;
                            }

                        case TokenId.Sql_Variant:
                            {
                                Advance();
                                dataType.SetDataType(DataType.SqlVariant);
                                break;
                            }

                        case TokenId.Uniqueidentifier:
                            {
                                Advance();
                                dataType.SetDataType(DataType.UniqueIdentifier);
                                break;
                            }

                        case TokenId.Sysname:
                            {
                                Advance();
                                dataType.SetDataType(DataType.SysName);
                                break;
                            }

                        case TokenId.Rowversion:
                            {
                                Advance();
                                dataType.SetDataType(DataType.RowVersion);
                                break;
                            }

                        // A token flagged in BuiltInTypeTokens but not listed here fails, even if
                        // a later tier could have read it as a name.
                        default:
                            return false;
                    }

                    break;
                }

                // The second tier takes a single name token and maps its lowercase text to a type,
                // so spelling and case of the name do not matter: "NVarChar" and "nvarchar" both
                // give NVarchar.
                if (AheadIsDataTypeName())
                {
                    SimpleName name;
                    if (!ParseObjectNameToken(out name))
                    {
                        return false;
                    }

                    // ToLowerInvariant makes the match independent of culture, so the switch arms
                    // can be plain lowercase literals.
                    var lowerName = name.Name.ToLowerInvariant();

                    // Besides the lowercase type names, three further spellings come from
                    // StringResolver and map to Float, Decimal and Char; any other text gives
                    // Invalid, which the next check turns into failure.
                    dataType.SetDataType(lowerName switch
                    {
                        "hierarchyid" => DataType.HierarchyId,
                        "geometry" => DataType.Geometry,
                        "geography" => DataType.Geography,
                        "nchar" => DataType.NChar,
                        "nvarchar" => DataType.NVarchar,
                        "ntext" => DataType.NText,
                        "int" => DataType.Int,
                        "integer" => DataType.Int,
                        "smallint" => DataType.SmallInt,
                        "tinyint" => DataType.TinyInt,
                        "bit" => DataType.Bit,
                        "float" => DataType.Float,
                        "real" => DataType.Real,
                        "money" => DataType.Money,
                        "smallmoney" => DataType.SmallMoney,
                        "bigint" => DataType.BigInt,
                        "decimal" => DataType.Decimal,
                        "numeric" => DataType.Numeric,
                        "cursor" => DataType.Cursor,
                        "table" => DataType.Table,
                        "char" => DataType.Char,
                        "varchar" => DataType.Varchar,
                        "binary" => DataType.Binary,
                        "varbinary" => DataType.VarBinary,
                        "image" => DataType.Image,
                        "date" => DataType.Date,
                        "time" => DataType.Time,
                        "text" => DataType.Text,
                        "datetime" => DataType.DateTime,
                        "smalldatetime" => DataType.SmallDateTime,
                        "datetime2" => DataType.DateTime2,
                        "datetimeoffset" => DataType.DateTimeOffset,
                        "timestamp" => DataType.TimeStampRowId,
                        "sql_variant" => DataType.SqlVariant,
                        "uniqueidentifier" => DataType.UniqueIdentifier,
                        "sysname" => DataType.SysName,
                        "rowversion" => DataType.RowVersion,
                        _ when lowerName == StringResolver.GetString(-322485823) => DataType.Float,
                        _ when lowerName == StringResolver.GetString(-322520802) => DataType.Decimal,
                        _ when lowerName == StringResolver.GetString(-322521125) => DataType.Char,
                        _ => DataType.Invalid,
                    });

                    // An unknown name is rejected here, after its token has already been consumed.
                    if (dataType.GetDataType() == DataType.Invalid)
                    {
                        return false;
                    }

                    // After the name lookup only Varchar, NVarchar and VarBinary read an inline
                    // "(n)" or "(MAX)" suffix, because only they have a MAX form. Other types such
                    // as decimal rely on the shared suffix step after the switch.
                    if (dataType.GetDataType() == DataType.Varchar && GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        Advance();
                        var sizeKind = GetLookAheadTokenKind();
                        switch (sizeKind)
                        {
                            case TokenId.IntegerLiteral:
                                {
                                    NumericLiteral sizeV;
                                    if (!ParseIdentifierToken(out sizeV))
                                    {
                                        return false;
                                    }

                                    dataType.FirstChild = sizeV;
                                    break;
                                }

                            case TokenId.Max:
                                {
                                    Advance();
                                    dataType.SetDataType(DataType.VarcharMax);
                                    break;
                                }

                            default:
                                {
                                    return false;
                                }
                        }

                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            return false;
                        }
                    }

                    // Same handling as the Varchar suffix above, with MAX giving NVarcharMax.
                    if (dataType.GetDataType() == DataType.NVarchar && GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        Advance();
                        var sizeKind = GetLookAheadTokenKind();
                        switch (sizeKind)
                        {
                            case TokenId.IntegerLiteral:
                                {
                                    NumericLiteral sizeNV;
                                    if (!ParseIdentifierToken(out sizeNV))
                                    {
                                        return false;
                                    }

                                    dataType.FirstChild = sizeNV;
                                    break;
                                }

                            case TokenId.Max:
                                {
                                    Advance();
                                    dataType.SetDataType(DataType.NVarcharMax);
                                    break;
                                }

                            default:
                                {
                                    return false;
                                }
                        }

                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            return false;
                        }
                    }

                    // Same handling as the Varchar suffix above, with MAX giving VarBinaryMax.
                    if (dataType.GetDataType() == DataType.VarBinary && GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        Advance();
                        var sizeKind = GetLookAheadTokenKind();
                        switch (sizeKind)
                        {
                            case TokenId.IntegerLiteral:
                                {
                                    NumericLiteral sizeVB;
                                    if (!ParseIdentifierToken(out sizeVB))
                                    {
                                        return false;
                                    }

                                    dataType.FirstChild = sizeVB;
                                    break;
                                }

                            case TokenId.Max:
                                {
                                    Advance();
                                    dataType.SetDataType(DataType.VarBinaryMax);
                                    break;
                                }

                            default:
                                {
                                    return false;
                                }
                        }

                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    // The last tier accepts a type-name start token or any identifier and reads it
                    // as a possibly multipart name, so schema-qualified user types such as
                    // "dbo.Phone" can be parsed.
                    var typeNameStarts = TypeNameStartTokens;
                    token = LookAheadToken;
                    if (typeNameStarts[(int)token.Id] != 0 || AheadIsIdentifier())
                    {
                        FullyQualifiedNameNode multipartIdentifier;
                        if (!ParseColumnReference(out multipartIdentifier))
                        {
                            return false;
                        }

                        // Only the most recently consumed token's text is resolved, with one pair
                        // of surrounding square brackets or double quotes removed first. For
                        // example "[varchar]" becomes "varchar" by dropping the first and last
                        // characters.
                        dataType.SetDataType(TSqlSemanticLookahead.ParseDataType(Util.Helper.IsEnclosed(TokenText, '[', ']') || Util.Helper.IsEnclosed(TokenText, '"', '"') ?
                            TokenText[1..^1] : TokenText));

                        if (dataType.GetDataType() == DataType.Invalid)
                        {
                            return false;
                        }

                        // User-defined types never take a length here; a "(" after one is left to
                        // the shared suffix step, which decides by the size format of UserDefined.
                        if (dataType.GetDataType() != DataType.UserDefined)
                        {
                            // AheadIsTokenSequence only looks at "(" without consuming it, and
                            // only types that IsVariableLengthType reports as variable length read
                            // the inline length or MAX form.
                            if (AheadIsTokenSequence(TokenId.OpenParen) && TSqlSemanticLookahead.IsVariableLengthType(dataType.GetDataType()))
                            {
                                Advance();
                                var sizeKind = GetLookAheadTokenKind();
                                switch (sizeKind)
                                {
                                    case TokenId.IntegerLiteral:
                                        {
                                            NumericLiteral sizeUD;
                                            if (!ParseIdentifierToken(out sizeUD))
                                            {
                                                return false;
                                            }

                                            dataType.FirstChild = sizeUD;
                                            break;
                                        }

                                    case TokenId.Max:
                                        {
                                            Advance();
                                            // ToMaxLengthType turns the base type into its MAX
                                            // variant, so a bracketed name such as
                                            // "[nvarchar](max)" ends as the same MAX type the
                                            // keyword path would give.
                                            dataType.SetDataType(TSqlSemanticLookahead.ToMaxLengthType(dataType.GetDataType()));
                                            break;
                                        }

                                    default:
                                        {
                                            return false;
                                        }
                                }

                                if (!TryConsumeToken(TokenId.CloseParen))
                                {
                                    return false;
                                }
                            }
                        }
                    }
                    else
                    {
                        // Neither a type-name start token nor an identifier, so nothing here can
                        // begin a type.
                        return false;
                    }
                }

                break;
        }

        // The shared suffix step runs for every tier, including types that already read a length.
        // A type whose size format is Standalone leaves the "(" unconsumed for the caller.
        if (AheadIsTokenSequence(TokenId.OpenParen))
        {
            // Only the first number is read unless the type's format is PrecisionScale. For
            // "decimal(10, 2)", where Decimal has that format, 10 becomes FirstChild and 2 becomes
            // SecondChild; a type with a single size would fail at ", 2" because the closing
            // bracket is expected there.
            if (TSqlSemanticLookahead.GetDataTypeSizeFormat(dataType.GetDataType()) != DataTypeSizeFormat.Standalone)
            {
                Advance();
                NumericLiteral size;
                // MAX is not accepted here; only the inline suffix handling reads it.
                if (!ParseIdentifierToken(out size))
                {
                    return false;
                }

                dataType.FirstChild = size;

                if (TSqlSemanticLookahead.GetDataTypeSizeFormat(dataType.GetDataType()) == DataTypeSizeFormat.PrecisionScale && AheadIsTokenSequence(TokenId.Comma))
                {
                    Advance();
                    NumericLiteral scale;
                    if (!ParseIdentifierToken(out scale))
                    {
                        return false;
                    }

                    dataType.SecondChild = scale;
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
        }

        // Set last so the span covers every token consumed above, including a closing bracket.
        dataType.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Checks that exactly one type name follows and returns it as a SimpleName, with no size,
    /// precision or MAX suffix. Listed keywords are consumed without further checks. Everything
    /// else must pass AheadIsDataTypeName and then resolve, after bracket or quote stripping, to
    /// something other than Invalid. XML is accepted here though ParseDataType's keyword switch has
    /// no XML case. TEXT, CURSOR, TABLE, SYSNAME and ROWVERSION are not listed and so go through
    /// the name check.
    /// </summary>
    private bool ParseTypeName(out SimpleName typeName)
    {
        // This placeholder spans the lookahead token and is what the caller sees when the method
        // returns false; on success it is replaced.
        typeName = new SimpleName(LookAheadToken.TextRange);
        FullyQualifiedNameNode name = null;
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
                if (AheadIsDataTypeName())
                {
                    if (!ParseColumnReference(out name))
                    {
                        return false;
                    }

                    // As in ParseDataType, one pair of enclosing square brackets or double quotes
                    // is removed before the text is resolved, so "[int]" is checked as "int".
                    if (TSqlSemanticLookahead.ParseDataType(Util.Helper.IsEnclosed(TokenText, '[', ']') || Util.Helper.IsEnclosed(TokenText, '"', '"') ?
                                     TokenText[1..^1] : TokenText) == DataType.Invalid)
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }

                break;
        }

        // The returned name takes its text and range from the most recently consumed token, so for
        // a multipart name it holds only the last part.
        typeName = new SimpleName(TokenText, Token.TextRange)
        {
            EndOffset = Token.EndOffset
        };

        return true;
    }

    /// <summary>
    /// Parses the part of a table-check command that starts at its keyword. The keyword is consumed
    /// without checking its kind, so the caller must already have matched it. With no "(" after the
    /// keyword the clause is valid and has no operand. Inside the brackets it reads the table
    /// expression, then at most one option: NOINDEX or one of three repair modes. An optional WITH
    /// list may follow the closing bracket. The option and message tokens are consumed but not
    /// stored in the node.
    /// </summary>
    private bool ParseCheckTableClause(out SingleChildNode clause)
    {
        clause = new SingleChildNode(LookAheadToken.TextRange);
        Advance();

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            SqlExpression operand;
            // The table is read as a full OR expression, so anything that parser accepts,
            // including a quoted string, can appear as the operand.
            if (!ParseOrExpression(out operand))
            {
                return false;
            }

            clause.Operand = operand;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                // Only one option may follow the comma; a second comma, as in "(t, NOINDEX,
                // REPAIR_FAST)", fails at the closing-bracket check.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Noindex:
                        Advance();
                        break;

                    case TokenId.Repair_Allow_Data_Loss:
                        Advance();
                        break;

                    case TokenId.Repair_Fast:
                        Advance();
                        break;

                    case TokenId.Repair_Rebuild:
                        Advance();
                        break;

                    default:
                        return false;
                }
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }

            // WITH is only recognised after a bracketed table. ALL_ERRORMSGS must come first, and
            // NO_INFOMSGS, TABLOCK and ESTIMATEONLY may follow only in that fixed order, each
            // after a comma.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();
                if (!TryConsumeToken(TokenId.All_Errormsgs))
                {
                    return false;
                }

                // Order matters: for "WITH ALL_ERRORMSGS, TABLOCK" the comma is consumed here,
                // then NO_INFOMSGS is expected but TABLOCK is found, so the clause fails.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.No_Infomsgs))
                    {
                        return false;
                    }
                }

                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Tablock))
                    {
                        return false;
                    }
                }

                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Estimateonly))
                    {
                        return false;
                    }
                }
            }
        }

        // The clause ends at the last consumed token, which is the keyword alone when no bracketed
        // part follows.
        clause.EndOffset = Token.EndOffset;
        return true;
    }
}
