/*
 * Turns a SQLite schema script into table, column, index and constraint objects on the database
 * passed to the constructor. Parse splits the whole script into tokens once, then walks them with
 * a shared cursor, tokenPos. Every parse method reads from that cursor and leaves it on the first
 * token it did not consume, so the order of calls decides what each method sees. Tables are found
 * or created on the database; indexes, keys and check rules are attached to the table being
 * parsed. Any unexpected token throws through error, which adds the full script text to the
 * message.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Meta.Model;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using Util;

namespace MetaAdapter.Dbs.Sqlite
{
    /// <summary>
    /// Sqlite Parser
    /// </summary>
    public class SqliteParser
    {
        /// <summary>
        /// Target model: tables are looked up here by name or added here when they are not yet
        /// present.
        /// </summary>
        IDatabase _database;
        /// <summary>
        /// Index into tokens shared by every parse method; Advance and Retreat move it without any
        /// bounds check.
        /// </summary>
        int tokenPos = 0;
        private SqliteLexer lexer;
        /// <summary>
        /// Filled once per Parse call from the lexer; all reads index into this array through
        /// tokenPos.
        /// </summary>
        private SqliteToken[] tokens;
        /// <summary>
        /// Raw script text; token text is cut from it by offset, so it must be the same string the
        /// lexer tokenized.
        /// </summary>
        private string query;

        /// <summary>
        /// Used only to turn default-value text into a typed default for the column's type.
        /// </summary>
        private readonly SqliteEngine Engine;

        public SqliteParser(IDatabase db)
        {
            _database = db;
            Engine = new SqliteEngine();
        }

        internal void Advance(int num)
        {
            tokenPos += num;
        }

        internal void Retreat()
        {
            tokenPos--;
        }

        protected int Position => this.tokenPos;

        /// <summary>
        /// Moves to next ';'.
        /// </summary>
        internal void SkipStatement()
        {
            // Stops on a semicolon token or at the end, then steps one token further, so the
            // cursor lands past the semicolon.
            while (!IsAtEnd() && CurrentToken().Id != SqliteTokenId.SemiColon)
            {
                Advance(1);
            }
            Advance(1);
        }

        /// <summary>
        /// Returns the value of the current token as a string.
        /// </summary>
        /// <returns>The current string value</returns>
        internal string CurrentText()
        {
            return curstrp(CurrentToken());
        }

        /// <summary>
        /// Checks if we are at the end of the token source.
        /// </summary>
        /// <returns>Are we at the end of the token source?</returns>
        internal bool IsAtEnd()
        {
            // The last token in the array counts as the end, so the final token is never consumed
            // as content.
            return tokenPos >= (this.tokens.Length - 1);
        }

        /// <summary>
        /// Gets the current token.
        /// </summary>
        /// <returns>The current token</returns>
        internal SqliteToken CurrentToken()
        {
            return this.tokens[this.tokenPos];
        }

        /// <summary>
        /// Checks if the current token is equal (case-insensitive) to the input.
        /// </summary>
        /// <param name="s">The string to check against the current token</param>
        /// <returns>If the current token is equal to <paramref name="s"/>.</returns>
        internal bool CurrentTextIs(string s)
        {
            return string.Equals(this.curstrp(this.CurrentToken()), s, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Checks if the current token is equal (case-insensitive) to one of the items in the input.
        /// </summary>
        /// <param name="options">The strings to check against the current token</param>
        /// <returns>If the current token is equal to one of the items in <paramref name="options"/>.</returns>
        internal bool CurrentTextIsAny(string[] options)
        {
            string curstr = this.curstrp(this.CurrentToken());

            return options.Any(p => string.Equals(curstr, p, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Gets the string value of a <see cref="SqliteToken"/>.
        /// </summary>
        /// <param name="t">A token</param>
        /// <returns></returns>
        private string curstrp(SqliteToken t)
        {
            // Length is EndOffset minus StartOffset. For a token with StartOffset 10 and EndOffset
            // 15, this returns the 5 characters from offset 10 up to 14.
            return query.Substring((int)t.StartOffset, (int)(t.EndOffset - t.StartOffset));
        }

        private void error(string strp)
        {
            // Every parse failure ends up here. The message is built from resolved text fragments,
            // the detail string and the whole script.
            throw new Exception(StringResolver.GetString(1332376101) + strp + StringResolver.GetString(1332342697) + Environment.NewLine + StringResolver.GetString(1332376270) + query);
        }

        internal void Expect(string txt)
        {
            // On a match the cursor moves one token. On a mismatch error throws, so the cursor
            // never moves past an unexpected token.
            if (!CurrentTextIs(txt)) error(StringResolver.GetString(1332376257) + txt + StringResolver.GetString(1332376278) + CurrentText() + StringResolver.GetString(1332376318) + tokenPos + StringResolver.GetString(1332342697));
            Advance(1);
        }

        /// <summary>
        /// Gets the current token's string and then advances past it.
        /// This is commonly called to get a token's string value when
        /// there is no appropiate special handling.</summary>
        /// <returns>The token's string value</returns>
        internal string ReadValue()
        {
            // The raw token text is captured before advancing. SanitizeValue may then consume
            // further tokens, starting from the one after it.
            var value = Read();
            Advance(1);
            return SanitizeValue(value);
        }

        private string Read()
        {
            return CurrentText();
        }

        /// <summary>
        /// Replaces the parsed <paramref name="value"/> with the Database-specific value.
        /// </summary>
        /// <param name="value">a token value</param>
        /// <returns>Database-sanitized <paramref name="value"/></returns>
        private string SanitizeValue(string value)
        {
            // A token starting with a double quote is handed to Helper.WithoutDelimiters with '"'
            // as both delimiters.
            if (value.StartsWith('"'))
            {
                return Util.Helper.WithoutDelimiters(value, '"', '"');
            }

            // When the token matches one of two resolved opening strings, the following tokens are
            // joined with no separator. Joining stops at a token matching one of two closing
            // strings, and that closing token is skipped. The opening token itself is not part of
            // the result.
            if (Util.Helper.StrEqAnyI(value, new[] { StringResolver.GetString(1332332580), StringResolver.GetString(1332330370) }))
            {
                var result = string.Empty;
                while (!Util.Helper.StrEqAnyI(CurrentText(), new[] { StringResolver.GetString(1332332604), StringResolver.GetString(1332330370) }))
                {
                    result += CurrentText();
                    Advance(1);
                }

                Advance(1);
                return result;
            }

            return value;
        }

        /// <summary>
        /// Parses the database objects defined in <paramref name="ddlScript"/>.
        /// </summary>
        /// <param name="ddlScript">The DDL to parse.</param>
        /// <param name="table">An optional <see cref="Table"/> for the object creation context.</param>
        public void Parse(string ddlScript, Table table = null)
        {
            // Must be set before any token text is read, because curstrp slices this string.
            this.query = ddlScript;
            var textReader = new SqliteTextReader(ddlScript);
            lexer = new SqliteLexer(textReader);
            tokens = lexer.GetAllTokens();

            // Statements that start with the first resolved keyword are parsed. Those that start
            // with one of four other keywords are skipped through their semicolon, and any other
            // token is stepped over. After each, a run of tokens matching a further resolved text
            // is stepped over.
            while (!IsAtEnd())
            {
                if (CurrentTextIs(StringResolver.GetString(1332376195)))
                {
                    // The optional table is passed on and used only by the index-creation path. It
                    // names the table that the new index attaches to.
                    parseCreateStatement(table);
                }
                else
                {
                    var newCtx = CurrentTextIsAny(new[] { StringResolver.GetString(1332376208), StringResolver.GetString(1332376229), StringResolver.GetString(1332376250), StringResolver.GetString(1332376399) });
                    if (newCtx)
                    {
                        SkipStatement();
                    }
                    else
                    {
                        Advance(1);
                    }
                }

                while (!IsAtEnd() && CurrentTextIs(StringResolver.GetString(1332330969)))
                {
                    Advance(1);
                }
            }
        }

        /// <summary>
        /// Handles a table-level unique clause: a keyword, then a bracketed, separated column list,
        /// stored as an unnamed Unique index.
        /// </summary>
        private void parseUniqueConstraint(Table table)
        {
            Expect(StringResolver.GetString(1332376412));
            var index = table.AddIndex(string.Empty);
            index.Type = IndexType.Unique;
            Expect(StringResolver.GetString(1332343623));
            
            while (!IsAtEnd())
            {
                // Each element goes through ReadValue, so quoted names lose their quotes before
                // they are stored as index columns.
                index.AddColumn(ReadValue());
                if (CurrentTextIs(StringResolver.GetString(1332343647)))
                {
                    Advance(1);
                    break;
                }

                Expect(StringResolver.GetString(1332333949));
            }

            // An index with no name gets one from a prefix, the table name and each column name,
            // joined by the same separator. For table T with columns A and B, that is prefix, T, A
            // and B.
            if (index.Name == string.Empty)
            {
                index.Name = $"{StringResolver.GetString(1332376401)}{table.Name}{StringResolver.GetString(1332270753)}{string.Join(StringResolver.GetString(1332270753), index.ColumnNames)}";
            }
        }

        /// <summary>
        /// Parses a create statement.
        /// Assumes that the current token is the create keyword.
        /// </summary>
        private void parseCreateStatement(Table table)
        {
            // Steps past the leading keyword. The next token chooses between a table, a unique
            // index and a plain index.
            Advance(1);

            if (CurrentTextIs(StringResolver.GetString(1332281245)))
            {
                parseTableCreateStatement();
            }
            else if (CurrentTextIs(StringResolver.GetString(1332317756)))
            {
                // The extra step skips the uniqueness keyword, so parseIndexCreateStatement starts
                // on the index keyword in both branches.
                Advance(1);
                parseIndexCreateStatement(table, true);
            }
            else if (CurrentTextIs(StringResolver.GetString(1332319060)))
            {
                parseIndexCreateStatement(table, false);
            }
            else
            {
                error(StringResolver.GetString(1332376423) + CurrentText());
            }
        }

        private void parseIndexCreateStatement(Table table, bool unique)
        {
            // Skips the index keyword, then any of three optional words that may follow it.
            Advance(1);
            while (CurrentTextIsAny(new[] { StringResolver.GetString(1332315525), StringResolver.GetString(1332316872), StringResolver.GetString(1332315498) }))
            {
                Advance(1);
            }

            // Starts as null; C# concatenation treats null as empty, so the name is simply every
            // token up to the marker keyword, joined with no spaces.
            string indexName = null;

            while (!CurrentTextIs(StringResolver.GetString(1332316911)))
            {
                indexName += CurrentText();
                Advance(1);
            }

            // The index goes on the table passed to Parse, not on a table named in the statement.
            // Parsing an index therefore needs that argument.
            var index = table.GetOrAddIndex(indexName);
            index.Type = unique ? IndexType.Unique : IndexType.NonClustered;

            // Tokens between the marker keyword and the opening bracket, such as the target table
            // name, are skipped without being read.
            while (!CurrentTextIs(StringResolver.GetString(1332343623)))
            {
                Advance(1);
            }

            Advance(1);

            while (!IsAtEnd())
            {
                index.AddColumn(ReadValue());
                // One of two words, such as a sort direction, may follow each column name and is
                // skipped.
                if (CurrentTextIsAny(new[] { StringResolver.GetString(1332316083), StringResolver.GetString(1332315272) }))
                {
                    Advance(1);
                }

                if (CurrentTextIs(StringResolver.GetString(1332343647)))
                {
                    Advance(1);
                    return;
                }

                Expect(StringResolver.GetString(1332333949));
            }
        }

        /// <summary>
        /// Reads the table name, finds or adds the table, then parses bracketed elements until the
        /// closing token. Each element is a constraint, chosen by its leading keyword, or a column
        /// definition.
        /// </summary>
        private void parseTableCreateStatement()
        {
            Expect(StringResolver.GetString(1332281245));
            var tableName = ReadQualifiedName();
            // Reuses an existing SqliteTable of that name, so running a script twice merges
            // columns and indexes into the same table.
            var table = (SqliteTable)(_database.FindTable(tableName) as SqliteTable ?? _database.AddTable(tableName));
            Expect(StringResolver.GetString(1332343623));

            while (!IsAtEnd())
            {
                if (CurrentTextIs(StringResolver.GetString(1332376412)))
                {
                    parseUniqueConstraint(table);
                }
                else if (CurrentTextIs(StringResolver.GetString(1332473428)))
                {
                    parsePrimaryKeyConstraint(table);
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376349)))
                {
                    parseForeignKeyTableConstraint(table, null);
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376339)))
                {
                    parseConstraint(table);
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376380)))
                {
                    parseCheckConstraint(table);
                }
                else
                {
                    parseColumn(table);
                }

                // The closing token ends the definition. Otherwise the elements must be separated,
                // unless the tokens have run out.
                if (CurrentTextIs(StringResolver.GetString(1332343647)))
                {
                    Advance(1);
                    return;
                }

                if (!IsAtEnd())
                {
                    Expect(StringResolver.GetString(1332333949));
                }
            }
        }

        /// <summary>
        /// Handles a named constraint.
        /// </summary>
        private void parseConstraint(Table table)
        {
            // Skips the keyword and the constraint name. The name is not kept.
            Advance(2);

            if (CurrentTextIs(StringResolver.GetString(1332376349)))
            {
                parseForeignKeyTableConstraint(table, null);
                return;
            }

            if (CurrentTextIs(StringResolver.GetString(1332473428)))
            {
                parsePrimaryKeyConstraint(table);
                return;
            }

            // Any other named constraint is skipped up to the closing token but not past it. The
            // table loop then sees that token and ends the table definition there.
            while (!CurrentTextIs(StringResolver.GetString(1332343647)))
            {
                Advance(1);
            }
        }

        private void parseColumn(Table table)
        {
            // ReadValue strips quotes, so a quoted and an unquoted column name map to the same
            // column.
            string columnName = ReadValue();

            TableColumn column = table.FindColumn(columnName) ?? table.AddColumn(columnName);

            // A token matching this resolved keyword is skipped both before and after the type
            // name.
            if (CurrentTextIs(StringResolver.GetString(1332471873)))
            {
                ReadValue();
            }

            var columnType = ReadValue();
            // A column with no type is followed directly by a separator or closing token. Retreat
            // puts that token back, and a fixed resolved type name is used instead.
            if (Util.Helper.StrEqAnyI(columnType, new[] { StringResolver.GetString(1332343647), StringResolver.GetString(1332333949) }))
            {
                Retreat();
                columnType = StringResolver.GetString(1332276831);
            }

            column.ParseTypeName(columnType);

            if (CurrentTextIs(StringResolver.GetString(1332471873)))
            {
                ReadValue();
            }

            // A bracketed size after the type sets Precision, and an optional second number sets
            // Scale. Both numbers go through Convert.ToInt32, so text that is not a number throws.
            if (CurrentTextIs(StringResolver.GetString(1332343623)))
            {
                Advance(1);
                column.DataType.Precision = Convert.ToInt32(ReadValue());
                if (CurrentTextIs(StringResolver.GetString(1332333949)))
                {
                    Advance(1);
                    column.DataType.Scale = Convert.ToInt32(ReadValue());
                }
                Expect(StringResolver.GetString(1332343647));
            }

            // With no size given, DECIMAL becomes DOUBLE and VARCHAR gets a precision of 100, for
            // example VARCHAR with no brackets becomes VARCHAR precision 100.
            if (column.DataType.Precision == 0)
            {
                switch (column.DataType.ColumnType)
                {
                    case ColumnType.DECIMAL:
                    {
                        column.DataType.ColumnType = ColumnType.DOUBLE;
                        break;
                    }
                    case ColumnType.VARCHAR:
                    {
                        column.DataType.Precision = 100;
                        break;
                    }
                }
            }

            // Options follow only when the column does not end right after its type or size.
            if (!CurrentTextIsAny(new[] { StringResolver.GetString(1332333949), StringResolver.GetString(1332343647) }) && !IsAtEnd())
            {
                parseColumnOptions(table, column);
            }
        }

        private void parseColumnOptions(Table table, TableColumn column)
        {
            // Each pass handles one option, chosen by its leading keyword, until a separator or
            // closing token is reached. An unknown keyword throws, and running out of tokens ends
            // the loop.
            while (!CurrentTextIsAny(new[] { StringResolver.GetString(1332333949), StringResolver.GetString(1332343647) }))
            {
                if (CurrentTextIs(StringResolver.GetString(1332268667)))
                {
                    Advance(1);
                    // A bare nullability keyword clears NotNull. Preceded by the negating keyword,
                    // it sets NotNull.
                    column.NotNull = false;
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376368)))
                {
                    Advance(1);
                    Expect(StringResolver.GetString(1332268667));
                    column.NotNull = true;
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376380)))
                {
                    Advance(1);
                    parseCheckConstraint(column);
                }
                else if (CurrentTextIsAny(new[] { StringResolver.GetString(1332472756), StringResolver.GetString(1332277534) }))
                {
                    Advance(1);
                    column.Incrementing = true;
                }
                else if (CurrentTextIsAny(new[] { StringResolver.GetString(1332473428), StringResolver.GetString(1332376412), StringResolver.GetString(1332336714) }))
                {
                    // Column-level key words are left in place here; parseColDefReferences reads
                    // them itself.
                    parseColDefReferences(table, column);
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376522)))
                {
                    Advance(1);
                    // If the default is the null keyword, no Default is set and the null token is
                    // left for the next pass of the loop.
                    if (!CurrentTextIs(StringResolver.GetString(1332268667)))
                    {
                        if (CurrentTextIs(StringResolver.GetString(1332330482)))
                        {
                            Advance(1);
                            // The prefix token is added back in front of the next value before it
                            // is parsed as the default.
                            column.Default = Engine.ParseDefaultValue(StringResolver.GetString(1332330482) + ReadValue(), column.DataType.ColumnType);
                        }
                        else
                        {
                            string curstr;
                            // A bracketed default is captured whole, nested brackets included,
                            // through getConstraintDef.
                            if (this.Read() == StringResolver.GetString(1332343623))
                            {
                                curstr = this.getConstraintDef();
                            }
                            else
                            {
                                curstr = ReadValue();

                                // When the value is followed by this token, it and the next token
                                // are appended, so a three-token default is kept as a single
                                // string.
                                if (CurrentTextIs(StringResolver.GetString(1332342697)))
                                {
                                    curstr += ReadValue();
                                    curstr += ReadValue();
                                }
                            }

                            column.Default = Engine.ParseDefaultValue(curstr, column.DataType.ColumnType);
                        }
                    }
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376536)))
                {
                    // An inline reference gets a constraint name built from a prefix, the table
                    // name, a separator and the column name.
                    parseReferences(StringResolver.GetString(1332376553) + table.Name.Name + StringResolver.GetString(1332270753) + column.Name, table, column);
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376349)))
                {
                    parseForeignKeyTableConstraint(table, null);
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376339)))
                {
                    Expect(StringResolver.GetString(1332376339));
                    var name = ReadValue();

                    if (CurrentTextIs(StringResolver.GetString(1332473428)))
                    {
                        Expect(StringResolver.GetString(1332473428));
                        Expect(StringResolver.GetString(1332336714));
                        // A named primary key on a column creates both a Primary index and a
                        // PrimaryKey constraint on the column, with the same prefixed name. The
                        // parsed constraint name is not used for them.
                        table.AddIndex(StringResolver.GetString(1332272278) + table.Name.SanitizedName).Type = IndexType.Primary;
                        column.AddConstraint(StringResolver.GetString(1332272278) + table.Name.SanitizedName).Type = ConstraintType.PrimaryKey;
                    }
                    else
                    {
                        parseReferences(name, table, column);
                    }
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376547)))
                {
                    Advance(1);
                    if (CurrentTextIs(StringResolver.GetString(1332376561)))
                    {
                        // The collation option turns a TEXT column into CITEXT only when the
                        // collation keyword is followed by one particular value. Any other value
                        // is left unread.
                        if (column.DataType.ColumnType == ColumnType.TEXT)
                        {
                            column.DataType.ColumnType = ColumnType.CITEXT;
                        }

                        Advance(1);
                    }
                }
                else if (CurrentTextIs(StringResolver.GetString(1332376561)))
                {
                    if (column.DataType.ColumnType == ColumnType.TEXT)
                    {
                        column.DataType.ColumnType = ColumnType.CITEXT;
                    }

                    Advance(1);
                }
                else
                {
                    error(StringResolver.GetString(1332376454) + CurrentText());
                }

                if (IsAtEnd())
                {
                    break;
                }
            }
        }

        private void parseCheckConstraint(Table table)
        {
            // Steps two tokens ahead to read a column name, then Retreat leaves the cursor one
            // token after the starting keyword. From there getConstraintDef reads the bracketed
            // rule.
            Advance(2);
            var columnName = curstrp(CurrentToken());

            // GetColumn is given a raw token text that still has its quotes, unlike the names
            // stored through ReadValue.
            var column = table.GetColumn(columnName);

            Retreat();

            parseCheckConstraint(column);
        }

        private void parseCheckConstraint(TableColumn column)
        {
            // Check rules are stored on the column as unnamed constraints whose Definition is the
            // raw bracketed text.
            var constraint = column.AddConstraint(string.Empty);
            constraint.Type = ConstraintType.Check;
            constraint.Definition = getConstraintDef();
        }

        private string getConstraintDef()
        {
            var start = CurrentToken();
            var s = ReadValue();
            // The rule must start with an opening bracket; anything else throws.
            if (s != StringResolver.GetString(1332343623))
            {
                error(StringResolver.GetString(1332376496) + CurrentText());
            }

            // Counts brackets until the matching close. For (a > (b)) depth goes 1, 2, 1, 0, and
            // the loop stops after the last bracket.
            var depth = 1;
            SqliteToken end = SqliteToken.NullValue;

            while (depth > 0 && !IsAtEnd())
            {
                end = CurrentToken();
                var text = ReadValue();
                s += text;
                if (text == StringResolver.GetString(1332343623))
                {
                    depth++;
                }
                else if (text == StringResolver.GetString(1332343647))
                {
                    depth--;
                }
            }

            // If the tokens ran out before any token was read, end stays NullValue with id 0,
            // which is not valid, and parsing throws.
            if (!start.Valid || !end.Valid)
            {
                error(StringResolver.GetString(1332375560));
            }

            // The result is cut from the source between the first and last tokens, so the original
            // spacing is kept. The concatenated s is used only for the bracket checks.
            return lexer.GetText(start.StartOffset, end.EndOffset);
        }

        /// <summary>
        /// Builds an index for a single column from a column-level uniqueness or primary-key
        /// clause.
        /// </summary>
        private void parseColDefReferences(Table table, TableColumn column)
        {
            var constraintName = string.Empty;
            var isUnique = false;
            var isPrimary = false;

            if (CurrentTextIs(StringResolver.GetString(1332376412)))
            {
                Advance(1);
                isUnique = true;
                if (CurrentTextIsAny(new[] { StringResolver.GetString(1332336714), StringResolver.GetString(1332375615) }))
                {
                    Advance(1);
                }
            }
            else if (CurrentTextIs(StringResolver.GetString(1332473428)))
            {
                Advance(1);
                isPrimary = true;
                isUnique = true;
                // A primary key gets a fixed name made from a prefix and the table's sanitized
                // name. A unique key stays unnamed until the fallback below.
                constraintName = StringResolver.GetString(1332272278) + table.Name.SanitizedName;
                Expect(StringResolver.GetString(1332336714));
            }
            else
            {
                // Without either keyword, the current token must be one of two other words, or
                // parsing throws.
                if (!CurrentTextIsAny(new[] { StringResolver.GetString(1332336714), StringResolver.GetString(1332375615) }))
                {
                    error(StringResolver.GetString(1332375603) + CurrentText() + StringResolver.GetString(1332375789));
                }

                Advance(1);
            }

            var index = table.AddIndex(constraintName);
            if (isPrimary)
            {
                index.Type = IndexType.Primary;
            }
            else if (isUnique)
            {
                index.Type = IndexType.Unique;
            }

            index.AddColumn(column.Name);

            if (string.IsNullOrEmpty(index.Name))
            {
                // Table.Indexes.Length is read after AddIndex, so the count includes this index.
                // For a table that already has one index, the suffix is 2.
                index.Name = $"{StringResolver.GetString(1332375779)}{table.Name}{StringResolver.GetString(1332270753)}{table.Indexes.Length}";
            }
        }

        /// <summary>
        /// Handles an inline reference to another table. It links exactly one local column to one
        /// bracketed column in the foreign table.
        /// </summary>
        private void parseReferences(string constraintName, Table table, TableColumn column)
        {
            Advance(1);
            var constraint = table.AddConstraint(constraintName);
            constraint.ForeignTableName = ReadQualifiedName();
            Expect(StringResolver.GetString(1332343623));
            // ReadValue strips quotes from the foreign column name before it is paired with the
            // local column.
            constraint.AddFkColumn(column.Name, ReadValue());
            Expect(StringResolver.GetString(1332343647));
            // Reads any trailing update or delete actions into the new constraint, then skips up
            // to two optional option groups.
            parseConstraint(constraint);
            skipReferenceOptions();
        }

        private void skipReferenceOptions()
        {
            if (CurrentTextIs(StringResolver.GetString(1332375797)))
            {
                Advance(1);
            }

            if (CurrentTextIs(StringResolver.GetString(1332375686)))
            {
                // The second optional group is skipped as two tokens: the keyword and the word
                // after it.
                Advance(2);
            }
        }

        private void parseConstraint(Constraint constraint)
        {
            // Each pass reads one action clause. The token after the leading keyword decides
            // whether the action is for updates or deletes.
            while (CurrentTextIs(StringResolver.GetString(1332439306)))
            {
                Advance(1);
                var isUpdate = CurrentTextIs(StringResolver.GetString(1332376250));
                ForeignKeyAction fkAction = ForeignKeyAction.NoAction;

                Advance(1);
                var actionText = CurrentText().ToLowerInvariant();
                if (actionText == StringResolver.GetString(1332268558))
                {
                    fkAction = ForeignKeyAction.NoAction;
                    // The first action form has two words, so two tokens are skipped. Cascade and
                    // Restrict are single words.
                    Advance(2);
                }
                else if (actionText == StringResolver.GetString(1332375702))
                {
                    fkAction = ForeignKeyAction.Cascade;
                    Advance(1);
                }
                else if (actionText == StringResolver.GetString(1332375716))
                {
                    fkAction = ForeignKeyAction.Restrict;
                    Advance(1);
                }
                else if (actionText == StringResolver.GetString(1332278420))
                {
                    Advance(1);
                    // In the fourth form, the word after it picks SetDefault when it matches the
                    // default keyword, and SetNull for any other word.
                    fkAction = CurrentTextIs(StringResolver.GetString(1332376522)) ? ForeignKeyAction.SetDefault : ForeignKeyAction.SetNull;
                    Advance(1);
                }

                // A word that matches no action still stores NoAction, and the cursor stays on
                // that word.
                if (isUpdate)
                {
                    constraint.UpdateAction = fkAction;
                }
                else
                {
                    constraint.DeleteAction = fkAction;
                }
            }
        }

        /// <summary>
        /// Parses a referential constraint.
        /// The current token is assumed to be the foreign keyword.
        /// </summary>
        /// <param name="table">The current table context</param>
        /// <param name="constraint">The constraint to create, or null.</param>
        private void parseForeignKeyTableConstraint(Table table, Constraint constraint)
        {
            if (constraint == null)
            {
                // A generated name counts constraints after AddConstraint, so the table's second
                // constraint gets suffix 2.
                constraint = table.AddConstraint($"{StringResolver.GetString(1332376553)}{table.Name}{StringResolver.GetString(1332270753)}{table.Constraints.Count()}");
            }

            constraint.Type = ConstraintType.ForeignKey;

            Expect(StringResolver.GetString(1332376349));
            Expect(StringResolver.GetString(1332336714));
            Expect(StringResolver.GetString(1332343623));

            // Local columns are read first, then the referenced table and, if present, its column
            // list.
            var cols = new List<string>();
            while (!IsAtEnd())
            {
                cols.Add(ReadValue());
                if (CurrentTextIs(StringResolver.GetString(1332343647)))
                {
                    Advance(1);
                    break;
                }

                Expect(StringResolver.GetString(1332333949));
            }

            Expect(StringResolver.GetString(1332376536));
            constraint.ForeignTableName = this.ReadQualifiedName();
            var foreignCols = new List<string>();

            // may not exist in case of FK references PK
            if (CurrentTextIs(StringResolver.GetString(1332343623)))
            {
                Expect(StringResolver.GetString(1332343623));
                while (!IsAtEnd())
                {
                    foreignCols.Add(ReadValue());
                    if (CurrentTextIs(StringResolver.GetString(1332343647)))
                    {
                        Advance(1);
                        break;
                    }

                    Expect(StringResolver.GetString(1332333949));
                }

                // Columns are paired by position, so the referenced list must have at least as
                // many entries as the local list. Extra referenced columns are ignored.
                for (var i = 0; i < cols.Count; i++)
                {
                    constraint.AddFkColumn(cols[i], foreignCols[i]);
                }
            }
            else
            {
                foreach (var col in cols)
                {
                    // Without a referenced list, only local column names are stored.
                    constraint.AddFkColumn(col);
                }
            }

            parseConstraint(constraint);
        }

        private QualifiedName ReadQualifiedName()
        {
            // The name is read with its quotes removed by ReadValue, then split into parts by
            // QualifiedName.Parse with '"' as both delimiters.
            return QualifiedName.Parse(ReadValue(), '"', '"');
        }

        private void parsePrimaryKeyConstraint(Table table)
        {
            Expect(StringResolver.GetString(1332473428));
            Expect(StringResolver.GetString(1332336714));

            // A table-level primary key is a clustered Primary index, named with a prefix and the
            // table's sanitized name.
            var index = table.AddIndex(StringResolver.GetString(1332272278) + table.Name.SanitizedName);
            index.Type = IndexType.Primary;
            index.SubType = IndexSubType.Clustered;
            Expect(StringResolver.GetString(1332343623));

            while (!IsAtEnd())
            {
                index.AddColumn(ReadValue());
                // When the word after a column matches this keyword, the first table column, in
                // table order, whose name is already in the index is marked as incrementing.
                if (CurrentTextIs(StringResolver.GetString(1332320875)))
                {
                    var column = table.Columns.FirstOrDefault(p => index.ColumnNames.Contains(p.Name));
                    if (column != null)
                    {
                        column.Incrementing = true;
                    }

                    Advance(1);
                }

                if (CurrentTextIs(StringResolver.GetString(1332343647)))
                {
                    Advance(1);
                    break;
                }

                Expect(StringResolver.GetString(1332333949));
            }

            // The name is always set above, so this fallback only matters if the sanitized name
            // gives an empty result.
            if (string.IsNullOrEmpty(index.Name))
            {
                index.Name = $"{StringResolver.GetString(1332375779)}{table.Name}{StringResolver.GetString(1332270753)}{table.Indexes.Length}";
            }
        }
    }
}
