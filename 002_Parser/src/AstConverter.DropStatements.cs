/*
 * Translates parsed statements and expressions between the database-neutral Ast tree and the tsql
 * tree, with one method pair per construct, where each direction reads back the properties the
 * other direction writes. Conversions toward tsql return arrays, usually of one element, and an
 * empty array for null input. The reverse direction returns single nodes, and some of those
 * methods return null for null input. Child nodes go through shared helpers such as
 * ToInternalFullName, ToTsqlIdentifier, TranslateExpression and ToOmniIdentifier. Several tsql
 * nodes carry keyword flags under general-purpose names, for example GLOBAL as the negated flag or
 * IF EXISTS as the All flag, so both sides of a pair must use the same flag.
 */
using System;
using System.Linq;
using Parser.Base;
using Ast = Parser.Omni.Ast;
using tsql = Parser.TSQL.Base;

internal partial class AstConverter
{
    #region CreateUser

    internal CreateUserTypeStatement[] ToInternalCreateUser(Ast.CreateUser source)
    {
        // Null input yields an empty array rather than null. Any other input yields one
        // CreateUserTypeStatement that carries the source text range.
        if (source == null) return Array.Empty<CreateUserTypeStatement>();

        return [new CreateUserTypeStatement(source.TextRange)];
    }
    /// <summary>
    /// The user name, login and default schema are read from the Name, DefaultValue and BaseType
    /// slots of the tsql node, in that order, and each becomes an Ast identifier.
    /// </summary>
    internal Ast.CreateUser ToOmniCreateUser(CreateUserTypeStatement source)
    {
        return new Ast.CreateUser(source.TextRange)
        {
            Name = ToOmniIdentifier(source.Name),
            Login = ToOmniIdentifier(source.DefaultValue),
            DefaultSchema = ToOmniIdentifier(source.BaseType),
        };
    }
    #endregion
    #region CreateView

    // ----------------
    // CreateView
    // ----------------
    private tsql.Ast.Statement[] ToInternalCreateView(Ast.CreateView source)
    {
        // A null view yields an empty array. The SELECT goes through the general select conversion
        // first, and Guard.EnsureSingleElementOfType picks the single SelectStatement out of the
        // nodes it returns before the view node is built.
        if (source == null) return Array.Empty<tsql.Ast.Statement>();

        AstNode[] nodes = ToInternalSelect(source.Select);

        SelectStatement selectStmt = Guard.EnsureSingleElementOfType<SelectStatement>(nodes);

        var expr = selectStmt.SelectClause;

        // The property pattern matches only when the query has a clause whose From is null and no
        // modifier, and the body has no TOP. In that case the clause wrapper is removed so the
        // view holds the bare body. For example, a view over SELECT 1 loses its Clause, while
        // SELECT TOP 5 or any query with a FROM keeps it. The null-conditional chain treats a
        // missing body or specification as having no TOP.
        if (expr is { Clause: { From: null }, Modifier: null } && expr.Body?.Query?.FromClause == null)
        {
            expr.Clause = null;
        }

        CreateViewStatement3 result = new CreateViewStatement3(source.TextRange)
        {
            Name = ToInternalFullName(source.Name),
            Select = selectStmt,
        };

        return [result];
    }
    private Ast.CreateView ToOmniCreateView(CreateViewStatement3 source)
    {
        // The optional ColumnSpec becomes the view's attribute list, one attribute per entry. When
        // ColumnSpec is null, the null-coalescing fallback gives an empty array, so Attributes is
        // never null.
        var result = new Ast.CreateView(source.TextRange)
        {
            Name = ToOmniFullName(source.Name),
            Select = ToOmniSelect(source.Select),
            Attributes = source.ColumnSpec?.Entries.Select(x => ToOmniViewAttribute(x)).ToArray() ?? [],
        };

        return result;
    }
    #endregion
    #region Cte

    // Cte
    internal Ast.Cte ToOmniCte(KeyValueNode source)
    {
        // A KeyValueNode carries a CTE with the name in Key, the query expression in Value and the
        // column names in Extras. The query is wrapped in a new Ast.Select with an empty text
        // range, because the Ast side holds a full statement while the tsql side keeps only the
        // query expression.
        var result = new Ast.Cte(source.TextRange)
        {
            Name = ToOmniIdentifier(source.Key),
            Statement = new Ast.Select(TextRange.Empty) { Subquery = ToOmniSubquery(source.Value) },
            Columns = source.Extras.Select(x => ToOmniIdentifier(x)).ToArray(),
        };

        return result;
    }
    internal KeyValueNode ToInternalCte(Ast.Cte source)
    {
        // The CTE body goes through the general statement conversion and must come back as a
        // single SelectStatement. Only that statement's SelectClause is stored in the node.
        tsql.Ast.Statement[] array = ConvertStatement(source.Statement);
        AstNode[] helper = array;
        // helper is the same array viewed as AstNode[]. The guard's type check is what lets the
        // cast of helper[0] below succeed.
        Guard.EnsureSingleElementOfType<SelectStatement>(helper);

        var result = new KeyValueNode(source.TextRange)
        {
            Key = ToTsqlIdentifier(source.Name),
            Value = ((SelectStatement)helper[0]).SelectClause,
        };

        // Column names are appended to Extras in their original order, and ToOmniCte reads them
        // back as Columns. An empty column list leaves Extras empty.
        result.Extras.AddRange(source.Columns.Select(x => ToTsqlIdentifier(x)));

        return result;
    }
    #endregion
    #region __misc

    // ----------------
    // CumeDistFunction
    // ----------------
    internal Ast.SetFunctionExpression ToOmniCumeDist(SingleChildNode4 source)
    {
        // The tsql side uses a dedicated node that holds only the OVER clause in Child. The Ast
        // side folds it into a generic SetFunctionExpression named CUME_DIST of type
        // AggregateOrAnalytic.
        var result = new Ast.SetFunctionExpression(source.TextRange)
        {
            Name = Ast.Identifier.Build("CUME_DIST"),
            Over = ToOmniOverClause(source.Child),
            Type = Parser.Omni.SetFunctionExpressionType.AggregateOrAnalytic,
        };

        return result;
    }
    internal SingleChildNode4 ToInternalCumeDist(Ast.CumeDistFunction source)
    {
        // Only the OVER clause is carried across; the function itself is implied by the node type.
        var result = new SingleChildNode4(source.TextRange)
        {
            Child = ToBaseOverClause(source.Over),
        };

        return result;
    }

    // ----------------
    // DataTypeDefinition
    // ----------------
    protected void FillInternalDataType(Ast.DataTypeDefinition source, DataTypeReference target)
    {
        // Copies size arguments onto an existing DataTypeReference. DECIMAL and NUMERIC carry
        // precision in FirstChild and scale in SecondChild, and the character and binary types
        // carry their length in FirstChild, taken from Precision. Every other type leaves both
        // children untouched. For example, DECIMAL(10,2) sets FirstChild to 10 and SecondChild to
        // 2, while VARCHAR(50) sets only FirstChild to 50.
        switch (source.Type)
        {
            case OmniType.Decimal:
            case OmniType.Numeric:
                target.FirstChild = ToTsqlIntegerLiteral(source.Precision);
                // Scale goes through the general expression translator and is then cast to
                // NumericLiteral. The cast succeeds only when the translated scale is a
                // NumericLiteral or null.
                target.SecondChild = (NumericLiteral)TranslateExpression(source.Scale);
                break;

            case OmniType.Binary:
            case OmniType.Char:
            case OmniType.NChar:
            case OmniType.NVarchar:
            case OmniType.VarBinary:
            case OmniType.Varchar:
                target.FirstChild = ToTsqlIntegerLiteral(source.Precision);
                break;
        }
    }
    protected void FillOmniDataType(DataTypeReference source, Ast.DataTypeDefinition target)
    {
        // Reads the same slots back. FirstChild becomes Precision for every sized type, and
        // SecondChild becomes Scale only for DECIMAL and NUMERIC. For types not listed, the
        // target's Precision and Scale keep whatever values they already had.
        switch (source.GetDataType())
        {
            case tsql.DataType.Decimal:
            case tsql.DataType.Numeric:
                target.Precision = ToOmniIntegerLiteral(source.FirstChild);
                target.Scale = ToOmniIntegerLiteral(source.SecondChild);
                break;

            case tsql.DataType.Binary:
            case tsql.DataType.Char:
            case tsql.DataType.NChar:
            case tsql.DataType.NVarchar:
            case tsql.DataType.VarBinary:
            case tsql.DataType.Varchar:
                target.Precision = ToOmniIntegerLiteral(source.FirstChild);
                break;

            // Default precision for sysname is 128. Must be set explicitly.
            // https://learn.microsoft.com/en-us/sql/t-sql/data-types/sysname-transact-sql?view=sql-server-ver17
            case tsql.DataType.SysName: target.Precision = ToOmniIntegerLiteral(source.FirstChild) ?? Ast.IntegerLiteral.Build(128); break;
        }
    }

    // ----------------
    // DbccStatement
    // ----------------
    internal DbccStatement2[] ToInternalDbcc(Ast.DbccStatement source)
    {
        // Only the text range is carried in either direction, and null input gives an empty array.
        if (source == null) return Array.Empty<DbccStatement2>();

        var result = new DbccStatement2(source.TextRange);

        return [result];
    }
    internal Ast.DbccStatement ToOmniDbcc(DbccStatement2 source)
    {
        var result = new Ast.DbccStatement(source.TextRange);

        return result;
    }

    // ----------------
    // DeallocateCursor
    // ----------------
    internal ComparisonStatement[] ToInternalDeallocateCursor(Ast.DeallocateCursor source)
    {
        // The cursor reference goes into one of two slots, so exactly one of them is non-null.
        // Names starting with @ go into Right and all other names go into Left. For example,
        // DEALLOCATE @c sets Right, and DEALLOCATE c sets Left. The GLOBAL keyword is stored as
        // the node's negated flag.
        ComparisonStatement result = new ComparisonStatement(source.TextRange)
        {
            Left = !source.Cursor.Name.StartsWith('@') ? ToTsqlIdentifier(source.Cursor) : null,
            Right = source.Cursor.Name.StartsWith('@') ? ToTsqlIdentifier(source.Cursor) : null,
        };
        result.SetNegated(source.Global);

        return [result];
    }
    internal Ast.DeallocateCursor ToOmniDeallocateCursor(ComparisonStatement source)
    {
        // Whichever slot is filled becomes the cursor name, with Left checked first. The negated
        // flag is read back as Global, mirroring ToInternalDeallocateCursor.
        var result = new Ast.DeallocateCursor(source.TextRange)
        {
            Cursor = ToOmniIdentifier(source.Left ?? source.Right),
            Global = source.GetNegated(),
        };

        return result;
    }

    // ----------------
    // DeclareCursor
    // ----------------
    internal DeclareVariableStatement[] ToInternalDeclareCursor(Ast.DeclareCursor source)
    {
        // The cursor is encoded as a variable declaration. Target holds the cursor name, and Value
        // holds a StatementBlock6 whose Name is a SelectStatement wrapping the query; both
        // wrappers reuse the query's text range. ToOmniCursorDeclaration relies on this shape to
        // tell a cursor apart from an ordinary variable declaration.
        DeclareVariableStatement result = new DeclareVariableStatement(source.TextRange)
        {
            Target = ToTsqlIdentifier(source.Name),
            Value = new StatementBlock6(source.TextRange)
            {
                Name = new SelectStatement(source.Query.TextRange)
                {
                    SelectClause = new QueryExpressionNode(source.Query.TextRange)
                    {
                        Body = ToTsqlSubquery(source.Query),
                    },
                },
            },
        };

        // Only FOR UPDATE OF columns are kept, appended to the block's Items in order. An
        // updatability clause with no columns adds nothing, and the clause type itself is not
        // stored.
        if (source.Updatability?.Columns is { Length: > 0 } cols)
        {
            result.Value.Items.AddRange(cols.Select(x => ToTsqlIdentifier(x)));
        }

        return [result];
    }
    internal Ast.Statement ToOmniCursorDeclaration(DeclareVariableStatement source)
    {
        // DeclareVariableStatement serves both DECLARE forms, so the node's shape decides the
        // result. Any Declarations means an ordinary variable declaration. No Declarations and no
        // Target gives an empty variable declaration. Only a Target with no Declarations is read
        // as a cursor. This order of checks means a node holding both Declarations and a Target
        // comes back as variables.
        if (source.Declarations.Count > 0)
        {
            return new Ast.VariableDeclaration(source.TextRange)
            {
                Items = source.Declarations.Select(x => ToOmniDeclareItem(x)).ToArray(),
            };
        }

        if (source.Target == null)
        {
            return new Ast.VariableDeclaration(source.TextRange)
            {
                Items = Array.Empty<Ast.VariableDeclarationItem>(),
            };
        }

        // Type is always ForUpdate. Columns come from the block's Items, which
        // ToInternalDeclareCursor fills only with FOR UPDATE OF columns.
        var updatability = new Ast.UpdatabilityClause(source.TextRange)
        {
            Type = Parser.Omni.UpdatabilityClauseType.ForUpdate,
            Columns = source.Value.Items.Select(x => ToOmniIdentifier(x)).ToArray(),
        };
        // The query is read from the SelectClause of the statement stored in Value.Name, the slot
        // that ToInternalDeclareCursor fills.
        var query = ToOmniSubquery(source.Value.Name.SelectClause);

        var result = new Ast.DeclareCursor(source.TextRange)
        {
            Name = ToOmniIdentifier(source.Target),
            Query = query,
            Updatability = updatability,
        };

        return result;
    }

    // ----------------
    // DefaultExpression
    // ----------------
    internal SimpleNode ToInternalDefault(Ast.DefaultExpression source)
    {
        // DEFAULT carries nothing beyond its position, so a bare SimpleNode with the text range is
        // enough in both directions.
        return new SimpleNode(source.TextRange);
    }
    internal Ast.DefaultExpression ToOmniDefault(SimpleNode source)
    {
        return new Ast.DefaultExpression(source.TextRange);
    }

    // ----------------
    // Delete
    // ----------------
    internal DeleteStatement[] ToInternalDelete(Ast.Delete source)
    {
        // Create the Data delete
        var target = new DeleteStatement(source.TextRange);

        // Each Ast clause is stored in a fixed tsql property, and ToOmniDelete reads the same
        // properties back. With goes in Target, the table name in FromClause, Top in WithClause,
        // From in OutputIntoClause, Where in ReturningClause, Output in WhereCurrentOf, the rowset
        // function in OutputClause and Option in QueryOptions. A change to one side of this
        // pairing must be matched on the other, or clauses land in different places on the way
        // back.
        target.Target = ToWithModel(source.With);
        target.FromClause = ToInternalFullName(source.Table.Name);
        target.WithClause = ConvertTop(source.Top);
        target.OutputIntoClause = ToInternalFromClause(source.From);
        target.ReturningClause = ToWhereClauseNode(source.Where);
        target.WhereCurrentOf = ToBaseOutputClause(source.Output);
        target.OutputClause = ConvertRowsetFunctionLimitedToBase(source.RowsetFunctionLimited);
        target.QueryOptions = ToBaseOptionClause(source.Option);

        // Handle optional alias (table alias for the deleted table)
        if (source.AliasTableName is { } aliasIdent
            && ToTsqlIdentifier(aliasIdent) is { } aliasName
            && NodeExtensions.ToIdentifier(aliasName) is { } aliasScalar)
        {
            // When the alias converts to a scalar identifier, FromClause is replaced by the alias.
            // OutputIntoClause is then replaced by a one-entry list holding the real table with
            // that alias, overwriting the FROM clause converted above. For example, alias t on
            // table a.b gives FromClause t and a single source a.b AS t.
            target.FromClause = aliasScalar;
            target.OutputIntoClause = BuildTableNameAlias(source.Table.Name, ToTsqlIdentifier(aliasIdent), source.TextRange);
        }

        return [target];
    }
    private TableSourceList BuildTableNameAlias(Ast.FullName name, SimpleName alias, TextRange range)
    {
        // Builds a table source list with a single source. That source is marked TableNameAlias
        // and references the full table name with the given alias. Every node shares the
        // statement's text range.
        var list = new TableSourceList(range);

        var tableSource = new TableSourceNode(range);
        tableSource.SetSourceType(tsql.TableSourceType.TableNameAlias);
        tableSource.TableReference = new NamedObjectReference(range)
        {
            Name = ToInternalFullName(name),
            Alias = alias,
        };

        list.TableSources.Add(tableSource);

        return list;
    }
    internal Ast.Delete ToOmniDelete(DeleteStatement source)
    {
        // Reverses the ToInternalDelete pairing property by property. When an alias was used,
        // FromClause holds the alias, so Table comes back as the alias name while From holds the
        // real table with its alias.
        var target = new Ast.Delete(source.TextRange)
        {
            From = ToOmniFromClause(source.OutputIntoClause),
            Where = ToOmniWhereClause(source.ReturningClause),
            With = ToWithClause(source.Target),
            Top = ToOmniTop(source.WithClause),
        };

        // A null FromClause leaves Table null instead of wrapping an empty name.
        target.Table = source.FromClause == null ? null : new Ast.NameWithDescendants(source.FromClause.TextRange) { Name = ToOmniFullName(source.FromClause) };
        target.Output = ToOmniOutputClause(source.WhereCurrentOf);
        target.RowsetFunctionLimited = ConvertRowsetFunctionLimitedFromBase(source.OutputClause);
        target.Option = ToOmniOptionClause(source.QueryOptions);
        // Table hints come from the WhereClause items, each converted with ToOmniTableHintLimited.
        // When WhereClause or its Items is null, Hints stays null rather than becoming an empty
        // array.
        target.Hints = source.WhereClause?.Items?.Select(x => ToOmniTableHintLimited(x)).ToArray();

        return target;
    }
    #endregion
    #region DenseRankFunction

    internal Ast.SetFunctionExpression ToOmniDenseRank(PlaceholderNode7 source)
    {
        // This pair has the same shape as the CUME_DIST pair. PlaceholderNode7 holds only the OVER
        // clause in Body, and the Ast side uses a generic SetFunctionExpression named DENSE_RANK
        // of type AggregateOrAnalytic.
        var result = new Ast.SetFunctionExpression(source.TextRange)
        {
            Type = Parser.Omni.SetFunctionExpressionType.AggregateOrAnalytic,
            Over = ToOmniOverClause(source.Body),
            Name = Ast.Identifier.Build("DENSE_RANK"),
        };
        return result;
    }
    internal PlaceholderNode7 ToInternalDenseRank(Ast.DenseRankFunction source)
    {
        var result = new PlaceholderNode7(source.TextRange);
        result.Body = ToBaseOverClause(source.Over);
        return result;
    }
    #endregion

    // ----------------
    // DerivedTable
    // ----------------
    private DerivedTableNode ToInternalDerivedTable(Ast.DerivedTable source)
    {
        // Part1 holds the subquery, Part2 the VALUES rows and Part7 the alias name, and
        // ToOmniDerivedTable reads the same Part slots.
        DerivedTableNode result = new DerivedTableNode(source.TextRange)
        {
            Part1 = ToTsqlQueryExpression(source.Subquery),
            Part2 = ConvertValuesClause(source.Values),
            Part7 = ToTsqlIdentifier(source.Alias?.Identifier),
        };

        // The type maps one to one by name between the two enums. Any value not listed throws
        // ArgumentOutOfRangeException, so a new enum member must be added to this switch and to
        // the one in ToOmniDerivedTable.
        result.SetDerivedTableType(source.Type switch
        {
            Parser.Omni.DerivedTableType.Invalid => tsql.DerivedTableType.Invalid,
            Parser.Omni.DerivedTableType.Delete => tsql.DerivedTableType.Delete,
            Parser.Omni.DerivedTableType.Insert => tsql.DerivedTableType.Insert,
            Parser.Omni.DerivedTableType.Merge => tsql.DerivedTableType.Merge,
            Parser.Omni.DerivedTableType.Subquery => tsql.DerivedTableType.Subquery,
            Parser.Omni.DerivedTableType.Update => tsql.DerivedTableType.Update,
            Parser.Omni.DerivedTableType.Values => tsql.DerivedTableType.Values,
            _ => throw new ArgumentOutOfRangeException(),
        });

        // Generate "column_N" for unnamed derived tables.
        if (result.Part7 == null
            && result.GetDerivedTableType() is tsql.DerivedTableType.Subquery or tsql.DerivedTableType.Values)
        {
            // aliasCounter is kept outside this method and is pre-incremented, so successive
            // unnamed subquery or VALUES tables get column_1, column_2 and so on. Delete, Insert,
            // Merge and Update derived tables without an alias stay unnamed.
            result.Part7 = SimpleName.Create($"column_{++aliasCounter}");
        }

        // Alias column names, when present, are appended to Items in order. This happens whether
        // the alias name was given or generated.
        if (source.Alias?.Columns is { Length: > 0 } cols)
        {
            result.Items.AddRange(cols.Select(x => ToTsqlIdentifier(x)));
        }

        return result;
    }
    internal Ast.DerivedTable ToOmniDerivedTable(DerivedTableNode source)
    {
        // An Alias object is always created, even when Part7 is null and Items is empty, so the
        // result never has a null Alias. A generated column_N name comes back as an ordinary alias
        // name.
        var result = new Ast.DerivedTable(source.TextRange)
        {
            Subquery = ToOmniSubquery(source.Part1),
            Values = ToOmniValuesClause(source.Part2),
            Alias = new Ast.Alias(source.TextRange)
            {
                Identifier = ToOmniIdentifier(source.Part7),
                Columns = source.Items.Select(x => ToOmniIdentifier(x)).ToArray(),
            },
            Type = source.GetDerivedTableType() switch
            {
                tsql.DerivedTableType.Invalid => Parser.Omni.DerivedTableType.Invalid,
                tsql.DerivedTableType.Delete => Parser.Omni.DerivedTableType.Delete,
                tsql.DerivedTableType.Insert => Parser.Omni.DerivedTableType.Insert,
                tsql.DerivedTableType.Merge => Parser.Omni.DerivedTableType.Merge,
                tsql.DerivedTableType.Subquery => Parser.Omni.DerivedTableType.Subquery,
                tsql.DerivedTableType.Update => Parser.Omni.DerivedTableType.Update,
                tsql.DerivedTableType.Values => Parser.Omni.DerivedTableType.Values,
                _ => throw new ArgumentOutOfRangeException(),
            },
        };

        return result;
    }

    // ----------------
    // DisableTrigger
    // ----------------
    internal TriggerStatement[] ToInternalDisableTrigger(Ast.DisableTrigger source)
    {
        // The target object goes into Body, and each trigger name is appended to Statements in
        // order. A null or empty TriggerNames array leaves Statements empty, which the reverse
        // method turns into an empty array.
        if (source == null) return Array.Empty<TriggerStatement>();

        var result = new TriggerStatement(source.TextRange)
        {
            Body = ToInternalFullName(source.OnObject),
        };
        if (source.TriggerNames is { Length: > 0 } triggerNames)
        {
            foreach (var item in triggerNames)
            {
                result.Statements.Add(ToInternalFullName(item));
            }
        }

        return [result];
    }
    internal Ast.DisableTrigger ToOmniDisableTrigger(TriggerStatement source)
    {
        // A null Body gives a null OnObject instead of converting a missing name.
        var result = new Ast.DisableTrigger(source.TextRange)
        {
            OnObject = source.Body == null ? null : ToOmniFullName(source.Body),
            TriggerNames = source.Statements.Select(x => ToOmniFullName(x)).ToArray(),
        };

        return result;
    }

    // ----------------
    // DistinctOverFunction
    // ----------------
    internal ExtendedStatement ToInternalDistinctOver(Ast.DistinctOverFunction source)
    {
        // The function name, argument and OVER clause go into Left, Right and Modifier, and the
        // DISTINCT flag is stored with SetIsAll. ToOmniDistinctOver reads GetIsAll back as
        // Distinct, so the flag keeps its meaning only across this pair.
        var result = new ExtendedStatement(source.TextRange);
        result.Left = ToTsqlIdentifier(source.Name);
        result.Right = TranslateExpression(source.Expression);
        result.Modifier = ToBaseOverClause(source.Over);
        result.SetIsAll(source.Distinct);

        return result;
    }
    internal Ast.DistinctOverFunction ToOmniDistinctOver(ExtendedStatement source)
    {
        var result = new Ast.DistinctOverFunction(source.TextRange)
        {
            Name = ToOmniIdentifier(source.Left),
            Expression = ToOmniExpression(source.Right),
            Over = ToOmniOverClause(source.Modifier),
            Distinct = source.GetIsAll(),
        };

        return result;
    }

    // ----------------
    // DropDatabase
    // ----------------
    internal OptionStatement2[] ToInternalDropDatabase(Ast.DropDatabase source)
    {
        // IF EXISTS is stored as the exclusive flag, and the database names are stored as plain
        // identifiers in Options in source order.
        if (source == null) return Array.Empty<OptionStatement2>();
        var result = new OptionStatement2(source.TextRange);
        result.SetExclusive(source.IfExists);
        result.Options.AddRange(source.Names.Select(x => ToTsqlIdentifier(x)));
        return [result];
    }
    internal Ast.DropDatabase ToOmniDropDatabase(OptionStatement2 source)
    {
        // This direction returns null for null input, where ToInternalDropDatabase returns an
        // empty array.
        if (source == null) return null;
        var result = new Ast.DropDatabase(source.TextRange)
        {
            IfExists = source.GetExclusive(),
            Names = source.Options.Select(x => ToOmniIdentifier(x)).ToArray(),
        };

        return result;
    }

    // ----------------
    // DropFunction
    // ----------------
    internal Ast.DropFunction ToOmniDropFunction(BlockStatement4 source)
    {
        // IF EXISTS is read from IsEnabled, and each entry in Statements becomes a full function
        // name.
        var result = new Ast.DropFunction(source.TextRange)
        {
            IfExists = source.IsEnabled(),
            Names = source.Statements.Select(x => ToOmniFullName(x)).ToArray(),
        };

        return result;
    }

    // ----------------
    // DropIndex
    // ----------------
    internal DropIndexStatement[] ToInternalDropIndex(Ast.DropIndex source)
    {
        var target = new DropIndexStatement(source.TextRange);

        return [target];
    }
    internal Ast.DropIndex ToOmniDropIndex(DropIndexStatement source)
    {
        // The statement must hold a single RangeNode item. The Start node of that item supplies
        // both the index name, through its string value, and its text range.
        var index = Guard.EnsureSingleElementOfType<RangeNode>(source.Items.ToArray<object>());

        var target = new Ast.DropIndex(source.TextRange)
        {
            IndexName = new Ast.Identifier(index.Start.TextRange){ Name = index.Start.AsStringValue() },
        };
        return target;
    }

    // ----------------
    // DropProcedure
    // ----------------
    internal ItemListStatement3[] ToInternalDropProcedure(Ast.DropProcedure source)
    {
        if (source == null) return Array.Empty<ItemListStatement3>();

        // IF EXISTS is carried in the distinct flag, and the procedure names are stored as full
        // names in Items.
        var result = new ItemListStatement3(source.TextRange);
        result.SetDistinct(source.IfExists);
        result.Items.AddRange(source.Names.Select(x => ToInternalFullName(x)));
        return [result];
    }
    internal Ast.DropProcedure ToOmniDropProcedure(ItemListStatement3 source)
    {
        if (source == null) return null;
        var result = new Ast.DropProcedure(source.TextRange)
        {
            IfExists = source.GetDistinct(),
            Names = source.Items.Select(x => ToOmniFullName(x)).ToArray(),
        };

        return result;
    }

    // ----------------
    // DropSequence
    // ----------------
    internal TableListStatement[] ToInternalDropSequence(Ast.DropSequence source)
    {
        if (source == null) return Array.Empty<TableListStatement>();

        var result = new TableListStatement(source.TextRange);
        // IF EXISTS is carried in the All flag. Null or empty Names leaves Items empty, which
        // comes back as no names.
        result.SetAll(source.IfExists);
        if (source.Names is { Length: > 0 } names)
        {
            result.Items.AddRange(names.Select(x => ToInternalFullName(x)));
        }

        return [result];
    }
    internal Ast.DropSequence ToOmniDropSequence(TableListStatement source)
    {
        if (source == null) return null;
        // The positional constructor receives the names, the IF EXISTS flag, two further flags
        // passed as false and the text range. The tsql node holds nothing to fill those two flags
        // from.
        var result = new Ast.DropSequence(
            source.Items.Select(x => ToOmniFullName(x)),
            source.GetAll(),
            false,
            false,
            source.TextRange);
        return result;
    }

    // ----------------
    // DropTable
    // ----------------
    internal DropStatement[] ToInternalDropTable(Ast.DropTable source)
    {
        if (source == null) return Array.Empty<DropStatement>();

        var result = new DropStatement(source.TextRange);
        // IF EXISTS maps to the node's own IfExists flag, and every table name goes into
        // DropTargets as a full name.
        result.SetIfExists(source.IfExists);
        result.DropTargets.AddRange(source.Names.Select(x => ToInternalFullName(x)));
        return [result];
    }
    internal Ast.DropTable ToOmniDropTable(DropStatement source)
    {
        if (source == null) return null;
        var result = new Ast.DropTable(source.TextRange)
        {
            Names = source.DropTargets.Select(x => ToOmniFullName(x)).ToArray(),
            IfExists = source.IsIfExists(),
        };

        return result;
    }

    // ----------------
    // DropTrigger
    // ----------------
    internal DropTriggerStatement[] ToInternalDropTrigger(Ast.DropTrigger source)
    {
        if (source == null) return Array.Empty<DropTriggerStatement>();

        var result = new DropTriggerStatement(source.TextRange);
        // IF EXISTS is carried in the AllScope flag, which ToOmniDropTrigger reads back.
        result.SetAllScope(source.IfExists);
        result.Names.AddRange(source.Names.Select(x => ToInternalFullName(x)));
        return [result];
    }
    internal Ast.DropTrigger ToOmniDropTrigger(DropTriggerStatement source)
    {
        if (source == null) return null;
        var result = new Ast.DropTrigger(source.TextRange)
        {
            Names = source.Names.Select(x => ToOmniFullName(x)).ToArray(),
            IfExists = source.GetAllScope(),
        };

        return result;
    }

    // ----------------
    // DropType
    // ----------------
    internal OptionalStatement2[] ToInternalDropType(Ast.DropType source)
    {
        if (source == null) return Array.Empty<OptionalStatement2>();

        // Only the first name is kept, and extra names are not converted. A null or empty list
        // passes null to ToInternalFullName. ToOmniDropType rebuilds a one-element Names array
        // from Body.
        var target_name = source.Names is { Length: > 0 } ? source.Names[0] : null;

        var result = new OptionalStatement2(source.TextRange);
        result.SetEnabled(source.IfExists);
        result.Body = ToInternalFullName(target_name);
        return [result];
    }
    internal Ast.DropType ToOmniDropType(OptionalStatement2 source)
    {
        if (source == null) return null;
        var result = new Ast.DropType(source.TextRange)
        {
            IfExists = source.GetEnabled(),
            Names = [ToOmniFullName(source.Body)],
        };
        return result;
    }

    // ----------------
    // DropUser
    // ----------------
    internal FlaggedStatement3[] ToInternalDropUser(Ast.DropUser source)
    {
        if (source == null) return Array.Empty<FlaggedStatement3>();

        // As with DROP TYPE, only the first user name is kept. It is stored in Body as an
        // identifier rather than a full name, with IF EXISTS in the flag.
        var target_name = source.Names is { Length: > 0 } ? source.Names[0] : null;

        var result = new FlaggedStatement3(source.TextRange);
        result.SetFlag(source.IfExists);
        result.Body = ToTsqlIdentifier(target_name);
        return [result];
    }
    internal Ast.DropUser ToOmniDropUser(FlaggedStatement3 source)
    {
        // The user name is read from Body.FullName2.Name and wrapped in a new identifier with
        // Body's text range, so Names always has exactly one element.
        var result = new Ast.DropUser(source.TextRange)
        {
            IfExists = source.GetFlag(),
            Names = [new Ast.Identifier(source.Body.TextRange){ Name = source.Body.FullName2.Name }]
        };

        return result;
    }

    // ----------------
    // DropView
    // ----------------
    internal OptionStatement[] ToInternalDropView(Ast.DropView source)
    {
        if (source == null) return Array.Empty<OptionStatement>();

        var result = new OptionStatement(source.TextRange);
        // IF EXISTS maps to the IsEnabled flag, and each view name goes into Options as a full
        // name.
        result.SetIsEnabled(source.IfExists);
        result.Options.AddRange(source.Names.Select(x => ToInternalFullName(x)));
        return [result];
    }
    internal Ast.DropView ToOmniDropView(OptionStatement source)
    {
        if (source == null) return null;
        var result = new Ast.DropView(source.TextRange)
        {
            Names = source.Options.Select(x => ToOmniFullName(x)).ToArray(),
            IfExists = source.GetIsEnabled(),
        };
        return result;
    }

    // ----------------
    // EnableTrigger
    // ----------------
    internal TriggerStatement4[] ToInternalEnableTrigger(Ast.EnableTrigger source)
    {
        if (source == null) return Array.Empty<TriggerStatement4>();

        var result = new TriggerStatement4(source.TextRange);
        // This mirrors the DISABLE TRIGGER conversion but uses TriggerStatement4, with the target
        // object held in Head instead of Body.
        result.Head = ToInternalFullName(source.OnObject);
        if (source.TriggerNames is { Length: > 0 } triggerNames)
        {
            foreach (var item in triggerNames)
            {
                result.Statements.Add(ToInternalFullName(item));
            }
        }

        return [result];
    }
    internal Ast.EnableTrigger ToOmniEnableTrigger(TriggerStatement4 source)
    {
        var result = new Ast.EnableTrigger(source.TextRange)
        {
            OnObject = source.Head == null ? null : ToOmniFullName(source.Head),
            TriggerNames = source.Statements.Select(x => ToOmniFullName(x)).ToArray(),
        };

        return result;
    }
    #region ProcedureCallParameter

    internal FlaggedPairNode4 ToInternalProcedureCallParameter(Ast.ProcedureCallParameter source)
    {
        // The argument value goes into Left, the parameter name into Right and the OUTPUT marker
        // into the first flag. For example, @p = @x OUTPUT gives Left @x, Right @p and the flag
        // set.
        var result = new FlaggedPairNode4(source.TextRange)
        {
            Left = TranslateExpression(source.Expression),
        };
        result.SetFirstFlag(source.Output);
        result.Right = ToTsqlIdentifier(source.Name);

        return result;
    }
    internal Ast.ProcedureCallParameter ToOmniProcedureCallParameter(FlaggedPairNode4 source)
    {
        // Reads the same three slots back in the same pairing, so the value, name and OUTPUT
        // marker return to their own properties.
        var result = new Ast.ProcedureCallParameter(source.TextRange)
        {
            Expression = ToOmniExpression(source.Left),
            Output = source.GetFirstFlag(),
            Name = ToOmniIdentifier(source.Right),
        };

        return result;
    }


    #endregion
}
