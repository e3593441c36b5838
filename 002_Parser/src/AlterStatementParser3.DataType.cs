/*
 * Parses a SQL Server type reference at the lookahead token into a DataTypeSpec or a SimpleName.
 * TryParseDataType tries, in order: fixed keywords (CURSOR, DOUBLE PRECISION, TABLE with a column
 * list), keyword types from DataTypeKeywordTokens, names accepted by AheadIsDataTypeName, and
 * finally any name, which becomes a user-defined type. Each branch consumes its own tokens; a
 * shared tail then reads a parenthesized size or precision/scale for types whose size format
 * allows one. TryParseTypeName reads only a bare type name, with no size or column list. Both
 * methods fail by returning false, leaving their output partly built.
 */
using System;
using Parser.TSQL.Base;
using Util;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
	/// <summary>
	/// Returns false on any unexpected token, with the cursor left wherever parsing stopped. On
	/// success it returns true and sets node's end offset to the last consumed token.
	/// </summary>
	private bool TryParseDataType(out DataTypeSpec node)
	{
		// Assigned first so the out value exists on every early false return. Its range starts at
		// the type's first token.
		node = new DataTypeSpec(LookAheadToken.TextRange);
		// Filled only by the AheadIsDataTypeName branch.
		SimpleName name = null;
		// Filled only by the plain name branch, where it becomes FirstName for user-defined types.
		FullyQualifiedNameNode bnfName = null;

		TokenId tid = GetLookAheadTokenKind();
		switch (tid)
		{
			case TokenId.Cursor:
				Advance();
				node.SetDataType(DataType.Cursor);
				break;
			case TokenId.Double:
				Advance();
				// DOUBLE must be followed by PRECISION, and the pair is recorded as Float.
				if (!TryConsumeToken(TokenId.Precision)) return false;
				node.SetDataType(DataType.Float);
				break;
			default:
				if (tid == TokenId.Table)
				{
					Advance();
					node.SetDataType(DataType.Table);
					// TABLE without a parenthesis is accepted as a bare table type. The break
					// leaves the switch, and the size tail then sees no parenthesis.
					if (GetLookAheadTokenKind() != TokenId.OpenParen)
						break;

					Advance();

					TableColumnDefinition arg;
					// At least one element is required, so "TABLE()" fails here.
					if (!ParseTableElement(out arg))
						return false;

					node.Columns.Add(arg);

					// Stops at a comma that is directly followed by ")", so a trailing comma is
					// left for the check after the loops.
					while (AheadIsTokenSequence(TokenId.Comma) && !AheadIsTokenSequence(TokenId.Comma, TokenId.CloseParen))
					{
						Advance();
						TableColumnDefinition arg2;
						if (!ParseTableElement(out arg2))
							return false;
						node.Columns.Add(arg2);
					}

					// Accepts one more element that follows without a comma, when its first token
					// can start a table element, is an identifier, or is a special suffix. More
					// comma-separated elements may follow it.
					if (TableElementStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsSpecialSuffix())
					{
						TableColumnDefinition arg2;
						if (!ParseTableElement(out arg2))
						{
							return false;
						}
						node.Columns.Add(arg2);
					}

					while (AheadIsTokenSequence(TokenId.Comma) && !AheadIsTokenSequence(TokenId.Comma, TokenId.CloseParen))
					{
						Advance();
						TableColumnDefinition arg2;
						if (!ParseTableElement(out arg2))
							return false;
						node.Columns.Add(arg2);
					}

					// Allows one trailing comma, as in "(a int, b int,)".
					if (GetLookAheadTokenKind() == TokenId.Comma)
						Advance();

					if (!TryConsumeToken(TokenId.CloseParen))
						return false;
				}
				else if (DataTypeKeywordTokens[(int)LookAheadToken.Id] != 0)
				{
					// Each keyword branch consumes only the type keyword. Sizes are left to the
					// shared tail, except for the variable-length types below.
					if (GetLookAheadTokenKind() == TokenId.Bigint)
					{
						Advance();
						node.SetDataType(DataType.BigInt);
					}
					else if (GetLookAheadTokenKind() == TokenId.Decimal || GetLookAheadTokenKind() == TokenId.Dec)
					{
						// Both DECIMAL and DEC reach here; the DecimalTokens entry for the current
						// token decides whether this spelling is accepted.
						if (DecimalTokens[(int)LookAheadToken.Id] == 0)
							return false;
						Advance();
						node.SetDataType(DataType.Decimal);
					}
					else if (GetLookAheadTokenKind() == TokenId.Numeric)
					{
						// The lookahead is already known to be NUMERIC, so this consumes it.
						if (!TryConsumeToken(TokenId.Numeric)) return false;
						node.SetDataType(DataType.Numeric);
					}
					else if (GetLookAheadTokenKind() == TokenId.Int || GetLookAheadTokenKind() == TokenId.Integer)
					{
						// INT and INTEGER are gated by IntTokens in the same way as the decimal
						// spellings.
						if (IntTokens[(int)LookAheadToken.Id] == 0)
							return false;
						Advance();
						node.SetDataType(DataType.Int);
					}
					else if (GetLookAheadTokenKind() == TokenId.Smallint)
					{
						Advance();
						node.SetDataType(DataType.SmallInt);
					}
					else if (GetLookAheadTokenKind() == TokenId.Tinyint)
					{
						Advance();
						node.SetDataType(DataType.TinyInt);
					}
					else if (GetLookAheadTokenKind() == TokenId.Money)
					{
						Advance();
						node.SetDataType(DataType.Money);
					}
					else if (GetLookAheadTokenKind() == TokenId.Smallmoney)
					{
						Advance(); 
						node.SetDataType(DataType.SmallMoney);
					}
					else if (GetLookAheadTokenKind() == TokenId.Bit)
					{
						Advance();
						node.SetDataType(DataType.Bit);
					}
					else if (GetLookAheadTokenKind() == TokenId.Float)
					{
						Advance();
						node.SetDataType(DataType.Float);
					}
					else if (GetLookAheadTokenKind() == TokenId.Real)
					{
						Advance();
						node.SetDataType(DataType.Real);
					}
					else if (GetLookAheadTokenKind() == TokenId.Datetime)
					{
						Advance();
						node.SetDataType(DataType.DateTime);
					}
					else if (GetLookAheadTokenKind() == TokenId.Smalldatetime)
					{
						Advance();
						node.SetDataType(DataType.SmallDateTime);
					}
					else if (GetLookAheadTokenKind() == TokenId.Datetime2)
					{
						Advance();
						node.SetDataType(DataType.DateTime2);
					}
					else if (GetLookAheadTokenKind() == TokenId.Date)
					{
						Advance();
						node.SetDataType(DataType.Date);
					}
					else if (GetLookAheadTokenKind() == TokenId.Time)
					{
						Advance();
						node.SetDataType(DataType.Time);
					}
					else if (GetLookAheadTokenKind() == TokenId.Text)
					{
						Advance();
						node.SetDataType(DataType.Text);
					}
					else if (GetLookAheadTokenKind() == TokenId.Datetimeoffset)
					{
						Advance();
						node.SetDataType(DataType.DateTimeOffset);
					}
					else if (GetLookAheadTokenKind() == TokenId.Hierarchyid)
					{
						Advance();
						node.SetDataType(DataType.HierarchyId);
					}
					else if (GetLookAheadTokenKind() == TokenId.Geometry)
					{
						Advance();
						node.SetDataType(DataType.Geometry);
					}
					else if (GetLookAheadTokenKind() == TokenId.Geography)
					{
						Advance();
						node.SetDataType(DataType.Geography);
					}
					else if (GetLookAheadTokenKind() == TokenId.Char)
					{
						Advance();
						node.SetDataType(DataType.Char);
					}
					else if (GetLookAheadTokenKind() == TokenId.Character) // Semantically equiv to 'Char'
					{
						Advance();
						node.SetDataType(DataType.Char);
					}
					else if (GetLookAheadTokenKind() == TokenId.Varchar)
					{
						Advance();
						node.SetDataType(DataType.Varchar);
						// Without a parenthesis the break leaves the outer switch, so the type
						// stays plain Varchar.
						if (GetLookAheadTokenKind() != TokenId.OpenParen)
							break;

						Advance();
						// Takes either a literal length or MAX. MAX changes the type itself rather
						// than storing a size, so "varchar(max)" becomes VarcharMax with no
						// FirstChild.
						switch (GetLookAheadTokenKind())
						{
							case TokenId.IntegerLiteral:
								NumericLiteral integer;
								if (!ParseTokenValue(out integer))
									return false;
								// "varchar(50)" stores the literal 50 as FirstChild and keeps the
								// type Varchar.
								node.FirstChild = integer;
								break;
							case TokenId.Max:
								Advance();
								node.SetDataType(DataType.VarcharMax);
								break;
							default:
								return false;
						}
						if (!TryConsumeToken(TokenId.CloseParen))
							return false;
					}
					else if (GetLookAheadTokenKind() == TokenId.Nchar)
					{
						Advance();
						node.SetDataType(DataType.NChar);
					}
					else if (GetLookAheadTokenKind() == TokenId.Nvarchar)
					{
						Advance();
						node.SetDataType(DataType.NVarchar);
						// Same length handling as varchar: a literal goes to FirstChild, and MAX
						// switches the type to NVarcharMax.
						if (GetLookAheadTokenKind() != TokenId.OpenParen)
							break;

						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.IntegerLiteral:
								NumericLiteral integer;
								if (!ParseTokenValue(out integer))
									return false;
								node.FirstChild = integer;
								break;
							case TokenId.Max:
								Advance();
								node.SetDataType(DataType.NVarcharMax);
								break;
							default:
								return false;
						}
						if (!TryConsumeToken(TokenId.CloseParen))
							return false;
					}
					else if (GetLookAheadTokenKind() == TokenId.Ntext)
					{
						Advance();
						node.SetDataType(DataType.NText);
					}
					else if (GetLookAheadTokenKind() == TokenId.Binary)
					{
						Advance();
						node.SetDataType(DataType.Binary);
					}
					else if (GetLookAheadTokenKind() == TokenId.Varbinary)
					{
						Advance();
						node.SetDataType(DataType.VarBinary);
						// Same length handling again: MAX gives VarBinaryMax.
						if (GetLookAheadTokenKind() != TokenId.OpenParen)
							break;

						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.IntegerLiteral:
								NumericLiteral integer;
								if (!ParseTokenValue(out integer))
									return false;
								node.FirstChild = integer;
								break;
							case TokenId.Max:
								Advance();
								node.SetDataType(DataType.VarBinaryMax);
								break;
							default:
								return false;
						}
						if (!TryConsumeToken(TokenId.CloseParen))
							return false;
					}
					else if (GetLookAheadTokenKind() == TokenId.Image)
					{
						Advance();
						node.SetDataType(DataType.Image);
					}
					else if (GetLookAheadTokenKind() == TokenId.Timestamp)
					{
						Advance();
						node.SetDataType(DataType.TimeStampRowId);
					}
					else if (GetLookAheadTokenKind() == TokenId.Sql_Variant)
					{
						Advance();
						node.SetDataType(DataType.SqlVariant);
					}
					else if (GetLookAheadTokenKind() == TokenId.Uniqueidentifier)
					{
						Advance();
						node.SetDataType(DataType.UniqueIdentifier);
					}
					else if (GetLookAheadTokenKind() == TokenId.Sysname)
					{
						Advance();
						node.SetDataType(DataType.SysName);
					}
					else if (GetLookAheadTokenKind() == TokenId.Rowversion)
					{
						Advance();
						node.SetDataType(DataType.RowVersion);
					}
					else if (GetLookAheadTokenKind() == TokenId.Xml)
					{
						Advance();
						node.SetDataType(DataType.Xml);
						if (GetLookAheadTokenKind() != TokenId.OpenParen)
							break;
							
						// The XML form is "xml([CONTENT|DOCUMENT] collection)". The keyword is
						// optional, but the schema collection name is required.
						Advance();
						
						if (GetLookAheadTokenKind() == TokenId.Content || GetLookAheadTokenKind() == TokenId.Document)
						{
							switch (GetLookAheadTokenKind())
							{
								case TokenId.Content:
									Advance();
									// CONTENT sets flag two and DOCUMENT sets flag one. Neither
									// flag is set when the keyword is left out.
									node.SetFlagTwo(true);
									break;
								case TokenId.Document:
									Advance();
									node.SetFlagOne(true);
									break;
								default:
									return false;
							}
						}
						
						FullyQualifiedNameNode xmlSchemaCollection;
						if (!ParseMultipartName(out xmlSchemaCollection))
							return false;
						// The schema collection's multipart name is kept in SecondName.
						node.SecondName = xmlSchemaCollection;

						if (!TryConsumeToken(TokenId.CloseParen))
							return false;
					}
					else
					{
						// The token is in DataTypeKeywordTokens but has no branch above, so the
						// parse fails rather than falling through to the name branches.
						return false;
					}
				}
				else if (AheadIsDataTypeName())
				{	
					if (!ParseIdentifier2(out name)) return false;

					// The identifier is lowercased before lookup, so "NVARCHAR" and "nvarchar" map
					// alike. A name that maps to Invalid fails here instead of becoming
					// user-defined.
					node.SetDataType(ParseDataType(name.Name.ToLowerInvariant()));
					if (node.GetDataType() == DataType.Invalid)
						return false;

					// Only these three types take "(n)" or "(max)" in this branch. Other types
					// leave any parenthesis to the shared tail.
					if (node.GetDataType() == DataType.Varchar && GetLookAheadTokenKind() == TokenId.OpenParen)
					{
						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.IntegerLiteral:
								NumericLiteral integer;
								if (!ParseTokenValue(out integer))
									return false;
								node.FirstChild = integer;
								break;
							case TokenId.Max:
								Advance();
								node.SetDataType(DataType.VarcharMax);
								break;
							default:
								return false;
						}
						if (!TryConsumeToken(TokenId.CloseParen))
							return false;
					}

					if (node.GetDataType() == DataType.NVarchar && GetLookAheadTokenKind() == TokenId.OpenParen)
					{
						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.IntegerLiteral:
								NumericLiteral integer;
								if (!ParseTokenValue(out integer))
									return false;
								
								node.FirstChild = integer;
								break;
							case TokenId.Max:
								Advance();
								node.SetDataType(DataType.NVarcharMax);
								break;
							default:
								return false;
						}
						if (!TryConsumeToken(TokenId.CloseParen))
							return false;
					}
					
					if (node.GetDataType() == DataType.VarBinary && GetLookAheadTokenKind() == TokenId.OpenParen)
					{
						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.IntegerLiteral:
								NumericLiteral integer;
								if (!ParseTokenValue(out integer))
									return false;
								
								node.FirstChild = integer;
								break;
							case TokenId.Max:
								Advance();
								node.SetDataType(DataType.VarBinaryMax);
								break;
							default:
								return false;
						}
						if (!TryConsumeToken(TokenId.CloseParen))
							return false;
					}
				} // Triggered when we have something like "[table]" which should have been
					// parsed to "table" but was not for some reason.
				else if (NameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
				{
					// Reads the whole possibly-qualified name, such as "dbo.[int]".
					if (!ParseMultipartName(out bnfName))
						return false;

					// TokenText is the last token read by the multipart name. One pair of
					// enclosing brackets or double quotes is stripped: "[nvarchar]" has length 10,
					// so Substring(1, 8) yields "nvarchar". Unlike the branch above, the text is
					// not lowercased here.
					string typeText = Util.Helper.IsEnclosed(TokenText.AsSpan(), '[', ']') || Util.Helper.IsEnclosed(TokenText.AsSpan(), '"', '"')
						? TokenText.Substring(1, TokenText.Length - 2)
						: TokenText;
					node.SetDataType(ParseDataType(typeText));
					// A name that ParseDataType cannot map, such as "dbo.OrderList", is kept as
					// UserDefined with its full multipart name rather than failing.
					if (node.GetDataType() == DataType.Invalid) 
					{
						node.SetDataType(DataType.UserDefined);
						node.FirstName = bnfName;
					}
					// Only known variable-length types read "(n|max)" here. ToMaxLengthType gives
					// the MAX form of the type.
					if (node.GetDataType() != DataType.UserDefined && AheadIsTokenSequence(TokenId.OpenParen) && IsVariableLengthType(node.GetDataType()))
					{
						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.IntegerLiteral:
								NumericLiteral integer;
								if (!ParseTokenValue(out integer))
									return false;
								
								node.FirstChild = integer;
								break;
							case TokenId.Max:
								Advance();
								node.SetDataType(ToMaxLengthType(node.GetDataType()));
								break;
							default:
								return false;
						}
						if (!TryConsumeToken(TokenId.CloseParen))
							return false;
					}
				}
				else
				{
					return false;
				}
				break;
		}
		
		// Shared size tail for every branch. Types whose format is Standalone never read a
		// parenthesis here. If a branch above already consumed its parenthesis, this block sees
		// only what follows it.
		if (AheadIsTokenSequence(TokenId.OpenParen) && GetDataTypeSizeFormat(node.GetDataType()) != DataTypeSizeFormat.Standalone)
		{
			Advance();
			
			NumericLiteral size;
				
			if (!ParseTokenValue(out size))
				return false;
			// The first number is stored as FirstChild, whether it is a length, a precision or a
			// fractional-seconds count.
			node.FirstChild = size;
			
			// A second number is read only for PrecisionScale formats. "decimal(10, 2)" then gives
			// FirstChild 10 and SecondChild 2; "decimal(10)" leaves SecondChild unset.
			if (GetDataTypeSizeFormat(node.GetDataType()) == DataTypeSizeFormat.PrecisionScale && AheadIsTokenSequence(TokenId.Comma))
			{
				Advance();
				NumericLiteral scale;
				if (!ParseTokenValue(out scale))
					return false;
				
				node.SecondChild = scale;
			}
			
			if (!TryConsumeToken(TokenId.CloseParen))
				return false;
		}
		
		// Token is the last consumed token, so the span ends after ")" when a size was read, and
		// after the type name otherwise.
		node.EndOffset = Token.EndOffset;
		return true;	
	}

	/// <summary>
	/// Checks that a type name is present and captures its text, consuming only the name and never
	/// a size. For "double precision" only DOUBLE is consumed, and for a qualified name only the
	/// last part is kept.
	/// </summary>
	private bool TryParseTypeName(out SimpleName bnf)
	{
		// Assigned before the switch so that the out value exists on the false returns.
		bnf = new SimpleName(LookAheadToken.TextRange);
		FullyQualifiedNameNode qualifiedName = null;

		switch (GetLookAheadTokenKind())
		{
			// Each listed keyword is accepted by consuming that one token. Keywords not listed
			// here fall to the default branch and must pass AheadIsDataTypeName.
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
					// A qualified name is allowed, but only its last token is tested and returned.
					if (!ParseMultipartName(out qualifiedName))
					{
						return false;
					}

					// Strips one pair of enclosing brackets or double quotes, as in
					// TryParseDataType: "[int]" becomes "int".
					string typeText = Util.Helper.IsEnclosed(TokenText.AsSpan(), '[', ']') || Util.Helper.IsEnclosed(TokenText.AsSpan(), '"', '"')
						? TokenText.Substring(1, TokenText.Length - 2)
						: TokenText;
					// The mapped type is used only as a check and is then discarded. Unknown names
					// fail here, whereas TryParseDataType turns them into UserDefined.
					if (ParseDataType(typeText) == DataType.Invalid)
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

		// Replaces the placeholder with the text and range of the last consumed token, so
		// "dbo.[int]" yields a name built from "[int]", delimiters included.
		bnf = new SimpleName(TokenText, Token.TextRange);
		bnf.EndOffset = Token.EndOffset;
		return true;
	}
}
