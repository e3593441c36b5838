/*
 * Translates dialect-neutral statement trees into the warehouse dialect, and back again for tables
 * and a few other statement kinds. ConvertStatement is the entry point. It dispatches each
 * statement by node type to a Convert or Skip method, and every one of them returns an array, so
 * one source statement can become zero, one or several target statements. Tables, keys, sequences,
 * packages, loops and raised errors are rewritten as table, ALTER, SET, SELECT and routine
 * statements. Unsupported functions throw TranspilationException. Any other unexpected exception
 * is wrapped with the node name before it propagates.
 */
#pragma warning disable IDE0060 // Remove unused parameter

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using FabricWarehouse = Parser.TSQL.FabricWarehouse;
using Omni = Parser.Omni;
using QuerySpecification = Parser.TSQL.Base.Ast.QuerySpecification;
using Statement = Parser.TSQL.Base.Ast.Statement;

internal sealed class FabricWarehouseTransformer : AstConverter
{
    /// <summary>
    /// Case-insensitive names of standard functions that ConvertStandardFunction rejects with a
    /// TranspilationException before any conversion is done.
    /// </summary>
    internal static readonly HashSet<string> UnsupportedFunctionNames = new(StringComparer.OrdinalIgnoreCase)
    {
        StringResolver.GetString(-322561355),
        StringResolver.GetString(-322561341),
        StringResolver.GetString(-322561520),
        StringResolver.GetString(-322560054),
        StringResolver.GetString(-322560234),
        StringResolver.GetString(-322560253),
        StringResolver.GetString(-322560207),
    };

    /// <summary>
    /// Case-insensitive names of parameterless built-in functions that ConvertBuiltInFunction
    /// rejects in the same way as the standard-function set.
    /// </summary>
    internal static readonly HashSet<string> UnsupportedBuiltInFunctionNames = new(StringComparer.OrdinalIgnoreCase)
    {
        StringResolver.GetString(-322551591),
        StringResolver.GetString(-322551611),
        StringResolver.GetString(-322551566),
        StringResolver.GetString(-322551778),
        StringResolver.GetString(-322551789),
        StringResolver.GetString(-322551748),
        StringResolver.GetString(-322551763),
        StringResolver.GetString(-322551714),
        StringResolver.GetString(-322551730),
        StringResolver.GetString(-322551743),
        StringResolver.GetString(-322551703),
        StringResolver.GetString(-322550889),
        StringResolver.GetString(-322550911),
        StringResolver.GetString(-322550865),
        StringResolver.GetString(-322548890),
        StringResolver.GetString(-322550823),
        StringResolver.GetString(-322550841),
        StringResolver.GetString(-322550795),
        StringResolver.GetString(-322551010),
        StringResolver.GetString(-322551027),
    };

    /// <summary>
    /// Emits the bulk load as a single TableDefinitionStatement. The data file goes into Literals
    /// and each recognised option goes into References as a CopyIntoOption. A null input yields an
    /// empty array, so the dispatcher emits nothing for it.
    /// </summary>
    internal TableDefinitionStatement[] ConvertBulkInsert(Omni.Ast.BulkInsert b)
    {
        if (b == null)
        {
            return [];
        }

        TableDefinitionStatement bulkInsertAction = new(b.TextRange)
        {
            TableName = ToInternalFullName(b.TableOrViewName),
        };
        var fileReference = ToBaseStringLiteral(b.DataFile);

        if (fileReference != null)
        {
            bulkInsertAction.Literals.Add(fileReference);
        }

        // A null option list counts as empty, and options that TranspileBulkInsertOption cannot
        // map (it returns null) are dropped.
        foreach (var opt in b.Options ?? [])
        {
            var kvp = TranspileBulkInsertOption(opt);

            if (kvp != null)
            {
                bulkInsertAction.References.Add(kvp);
            }
        }

        return [bulkInsertAction];
    }

    /// <summary>
    /// Tests FirstRow, then MaxErrors, then DataFileType, and returns on the first match. An option
    /// object that carries both FirstRow and MaxErrors therefore yields only FirstRow. A FirstRow
    /// or MaxErrors value that does not translate to a NumericLiteral is not emitted and falls
    /// through to the next check.
    /// </summary>
    private CopyIntoOption TranspileBulkInsertOption(Omni.Ast.BulkInsertOption o)
    {
        if (o.FirstRow != null &&
            TranslateExpression(o.FirstRow) is NumericLiteral expr1)
        {
            var firstRow = new CopyIntoOption(o.TextRange);
            firstRow.SetOptionType(FabricWarehouse.CopyIntoOptionType.FirstRow);
            firstRow.OptionValue = expr1;
            return firstRow;
        }

        if (o.MaxErrors != null &&
            TranslateExpression(o.MaxErrors) is NumericLiteral expr2)
        {
            var maxErrors = new CopyIntoOption(o.TextRange);
            maxErrors.SetOptionType(FabricWarehouse.CopyIntoOptionType.MaxErrors);
            maxErrors.OptionValue = expr2;
            return maxErrors;
        }

        // Any non-null file type matches, and its text is stored in OptionName, unlike the numeric
        // options, which use OptionValue.
        if (o.DataFileType is { } str2)
        {
            var fileType = new CopyIntoOption(o.TextRange);
            fileType.SetOptionType(FabricWarehouse.CopyIntoOptionType.FileType);
            fileType.OptionName = ToBaseStringLiteral(str2);
            return fileType;
        }

        return null;
    }

    /// <summary>
    /// Builds the column in three passes: constraints first (only primary and unique survive), then
    /// DEFAULT and IDENTITY attributes, then nullability. A null column yields null.
    /// </summary>
    protected override ColumnDefinitionNode2 ToBaseColumnDefinition(Omni.Ast.ColumnDefinition c)
    {
        if (c == null)
        {
            return null;
        }

        var item = new ColumnDefinitionNode2(c.TextRange)
        {
            Name = ToTsqlIdentifier(c.Name),
            DataType = ToBaseDataType(c.DataType),
            Collation = TranslateExpression(c.ComputedExpression),
            Constraints = ToBaseColumnIndex(c.Index),
        };

        // Constraints that TranspileToConstraint maps to null are dropped here. Nullability is
        // read again directly from c.Constraints further down.
        foreach (var attr in c.Constraints ?? [])
        {
            var constraint = TranspileToConstraint(attr);

            if (constraint != null)
            {
                item.Options.Add(constraint);
            }
        }

        foreach (var attr in c.Attributes ?? [])
        {
            switch (attr.Type)
            {
                case Omni.ColumnAttributeType.Default:
                {
                    // A DEFAULT attribute without an expression adds nothing. Otherwise the
                    // translated expression is attached through the constraint's Reference.
                    if (attr.DefaultExpression is { } expr)
                    {
                        var constraint = new ColumnConstraintNode(attr.TextRange);
                        constraint.SetConstraintType(ColumnConstraintType.Default);
                        constraint.Reference = new NotForReplicationClause(attr.TextRange)
                        {
                            Option = TranslateExpression(expr),
                        };
                        item.Options.Add(constraint);
                    }
                    break;
                }
                case Omni.ColumnAttributeType.Identity:
                {
                    if (attr.Identity is { } id)
                    {
                        // Only an integer-literal increment that parses and is not 1 is rejected.
                        // For example, IDENTITY(1,5) throws, while IDENTITY(1,1), or an increment
                        // that is not an integer literal or does not parse, passes through.
                        if (id.Increment is Omni.Ast.IntegerLiteral { } il &&
                            long.TryParse(il.ValueText, NumberStyles.Integer, CultureInfo.InvariantCulture, out var val) &&
                            val != 1)
                        {
                            throw new TranspilationException($"{StringResolver.GetString(-322484968)}{val}{StringResolver.GetString(-322485081)}{item.Name?.Name}{StringResolver.GetString(-322485038)}");
                        }

                        // Seed and increment are kept as the LowerBound and UpperBound of Extra.
                        item.Extra = new FramePair(id.TextRange)
                        {
                            LowerBound = TranslateExpression(id.Seed),
                            UpperBound = TranslateExpression(id.Increment),
                        };
                    }
                    break;
                }
            }
        }

        // Only the first Nullability constraint counts. When there is none, the column's
        // nullability is left unchanged, which AddNotNullToPrimaryKeys later treats as
        // unspecified.
        if (c.Constraints?.FirstOrDefault(p => p.Type == Omni.ColumnConstraintType.Nullability) is { } nt)
        {
            item.SetNullability(nt.NotNull ? NullabilityType.NotNull : NullabilityType.Null);
        }

        return item;
    }

    /// <summary>
    /// Null means the constraint is dropped from the column. Primary and unique keys are kept here
    /// so that AddNotNullToPrimaryKeys can later move them into ALTER statements, and referential
    /// constraints are rebuilt from the source tree by TranspileForeignKeys.
    /// </summary>
    private ColumnConstraintNode TranspileToConstraint(Omni.Ast.ColumnConstraint c)
    {
        switch (c.Type)
        {
            case Omni.ColumnConstraintType.Nullability:
            {
                return null;
            }
            case Omni.ColumnConstraintType.Default:
            {
                return null;
            }
            case Omni.ColumnConstraintType.PrimaryKey:
            {
                var constraint = new ColumnConstraintNode(c.TextRange);
                constraint.SetConstraintType(ColumnConstraintType.PrimaryKey);
                return constraint;
            }
            case Omni.ColumnConstraintType.Unique:
            {
                var constraint = new ColumnConstraintNode(c.TextRange);
                constraint.SetConstraintType(ColumnConstraintType.UniqueKey);
                return constraint;
            }
            case Omni.ColumnConstraintType.Check:
            {
                return null;
            }
            case Omni.ColumnConstraintType.Referential:
            {
                return null;
            }
            default:
            {
                return null;
            }
        }
    }

    /// <summary>
    /// A materialized view becomes an ordinary view whose body is the translated query wrapped in a
    /// SelectStatement.
    /// </summary>
    internal CreateViewStatement3[] ConvertCreateMaterializedView(Omni.Ast.CreateMaterializedView s)
    {
        var select = new SelectStatement(s.TextRange)
        {
            SelectClause = ToTsqlQueryExpression(s.Query),
        };

        CreateViewStatement3 c = new(s.TextRange)
        {
            Name = ToInternalFullName(s.TableName),
            Select = select,
        };

        return [c];
    }

    /// <summary>
    /// Source tables with a Select take the CREATE TABLE AS path. Otherwise a Standard table is
    /// built, and items that map to null (indexes, invalid items, unsupported table constraints)
    /// are left out. A null input yields an empty array.
    /// </summary>
    internal CreateTableStatement3[] ConvertCreateTable(Omni.Ast.CreateTable c)
    {
        if (c == null)
        {
            return [];
        }

        if (c.Select != null)
        {
            return [TranspileCreateTableAs(c)];
        }

        var item = new CreateTableStatement3(c.TextRange);
        item.SetTableType(FabricWarehouse.CreateTableType.Standard);
        item.TableName = ToInternalFullName(c.Name);

        foreach (var itm in c.Items ?? [])
        {
            var ti = TranspileTableItem(itm);

            if (ti != null)
            {
                item.Columns.Add(ti);
            }
        }

        return [item];
    }

    /// <summary>
    /// The output order is fixed: the CREATE TABLE, then its primary/unique ALTERs, then its
    /// foreign-key ALTERs. AddNotNullToPrimaryKeys edits the column definitions of item after item
    /// has been added to the list, removing key constraints and possibly setting NOT NULL.
    /// </summary>
    internal Statement[] ConvertCreateTableStatements(Omni.Ast.CreateTable c)
    {
        List<Statement> statements = [];

        foreach (var item in ConvertCreateTable(c))
        {
            statements.Add(item);
            statements.AddRange(AddNotNullToPrimaryKeys(item));
            statements.AddRange(TranspileForeignKeys(c, item));
        }

        return statements.ToArray();
    }

    /// <summary>
    /// Reads the source tree rather than the converted table, because ConvertColumnDefinition drops
    /// referential constraints. Each column-level referential constraint becomes one ALTER TABLE
    /// that adds a foreign key from that column to the referenced table.
    /// </summary>
    private List<AlterTableStatement3> TranspileForeignKeys(Omni.Ast.CreateTable sourceTable, CreateTableStatement3 targetTable)
    {
        List<AlterTableStatement3> statements = [];

        foreach (var sourceItem in sourceTable.Items ?? [])
        {
            if (sourceItem.Type == Omni.CreateTableItemType.Column &&
                sourceItem.Column is { } c)
            {
                foreach (var cons in c.Constraints ?? [])
                {
                    if (cons.Type == Omni.ColumnConstraintType.Referential &&
                        cons.References is {} refs)
                    {
                        var foreignKey = AlterTableConstraint.CreateForeignKey(
                            AlterTableConstraintType.ForeignKey,
                            ToTsqlIdentifier(cons.Name),
                            ToInternalFullName(refs.ReferencedTable),
                            true);

                        // The referenced column is optional. When it is absent, the constraint is
                        // emitted with an empty referenced-column list.
                        IEnumerable<SimpleName> referencedColumns = refs.ReferencedColumn == null
                            ? Array.Empty<SimpleName>()
                            : new SingleItemList<SimpleName>(ToTsqlIdentifier(refs.ReferencedColumn));

                        statements.Add(AlterTableStatement3.Create(targetTable.TableName,
                            [
                                ConstraintNode2.CreateConstraint(
                                    foreignKey,
                                    Array.Empty<ConstraintEntry>(),
                                    referencedColumns,
                                    new SingleItemList<SimpleName>(ToTsqlIdentifier(c.Name)))
                            ],
                            AlterTableType.Constraint));
                    }
                }
            }
        }

        return statements;
    }

    /// <summary>
    /// Moves column-level primary and unique keys out of the column definitions into separate ALTER
    /// TABLE statements, one per constraint. For example, "id INT PRIMARY KEY" with no nullability
    /// becomes NOT NULL plus one primary-key ALTER on id, and "code INT NULL UNIQUE" stays nullable
    /// and gets one unique-key ALTER.
    /// </summary>
    private static List<AlterTableStatement3> AddNotNullToPrimaryKeys(CreateTableStatement3 targetTable)
    {
        List<AlterTableStatement3> statements = [];

        foreach (var item in targetTable.Columns)
        {
            if (item.GetItemType() == TableItemType.ColumnDefinition &&
                item.DefaultValue is { } colDef)
            {
                var pks = colDef.Options.Where(p => p.GetConstraintType() is ColumnConstraintType.PrimaryKey or ColumnConstraintType.UniqueKey).ToList();
                if (pks.Count > 0)
                {
                    // NOT NULL is only considered for primary keys. A column that carries only
                    // unique keys keeps its nullability.
                    bool addNotNull = pks.Any(p => p.GetConstraintType() == ColumnConstraintType.PrimaryKey);

                    if (addNotNull)
                    {
                        var colNull = colDef.GetNullability();
                        // Both a zero value and NotSpecified count as "not set". Only then is NOT
                        // NULL forced, so an explicit nullability written in the source is kept.
                        if (colNull == 0 || colNull == NullabilityType.NotSpecified)
                        {
                            addNotNull = true;
                        }
                        else
                        {
                            addNotNull = false;
                        }
                    }

                    if (addNotNull)
                    {
                        colDef.SetNullability(NullabilityType.NotNull);
                    }

                    foreach (var pk in pks)
                    {
                        // The ALTER keeps the constraint's own name when its Expression has an
                        // ObjectIdentifier. Otherwise a null name is passed, and the key covers
                        // this one column.
                        AlterTableConstraintType constraintType = pk.GetConstraintType() == ColumnConstraintType.PrimaryKey
                            ? AlterTableConstraintType.PrimaryKey
                            : AlterTableConstraintType.Unique;

                        statements.Add(AlterTableStatement3.Create(targetTable.TableName,
                            [
                                ConstraintNode2.CreateConstraint(
                                    AlterTableConstraint.CreateForeignKey(constraintType, pk.Expression?.ObjectIdentifier, null, true),
                                    new SingleItemList<ConstraintEntry>(ConstraintEntry.Create(FullyQualifiedNameNode.CreateFromObject(colDef.Name.Name), false)),
                                    Array.Empty<SimpleName>(),
                                    Array.Empty<SimpleName>())
                            ],
                            AlterTableType.Constraint));
                    }

                    // Builds the list of remaining options before clearing, so the non-key
                    // constraints are put back in their original order.
                    var filtered = colDef.Options.Where(p => p.GetConstraintType() switch
                    {
                        ColumnConstraintType.PrimaryKey => false,
                        ColumnConstraintType.UniqueKey => false,
                        _ => true,
                    }).ToList();

                    // Remove these as constraints, since they'll be added as alters
                    colDef.Options.Clear();

                    foreach (var cons in filtered)
                    {
                        colDef.Options.Add(cons);
                    }
                }
            }
        }

        return statements;
    }

    /// <summary>
    /// Converts in the reverse direction, from a warehouse table back to the neutral tree.
    /// Standard, Select and Clone all map to a Standard table, and only the name and column items
    /// are carried across. The creation flags are always reset to defaults.
    /// </summary>
    internal Omni.Ast.CreateTable ConvertToOmniCreateTable(CreateTableStatement3 table)
    {
        var result = new Omni.Ast.CreateTable(table.TextRange);
        result.Type = table.GetTableType() switch
        {
            FabricWarehouse.CreateTableType.Standard => Omni.CreateTableType.Standard,
            FabricWarehouse.CreateTableType.Select => Omni.CreateTableType.Standard,
            FabricWarehouse.CreateTableType.Clone => Omni.CreateTableType.Standard,
            _ => Omni.CreateTableType.Invalid,
        };
        result.Name = ToOmniFullName(table.TableName);
        // Items that ConvertToOmniCreateTableItem cannot map come back as null and are filtered
        // out.
        result.Items = table.Columns
            .Select(ConvertToOmniCreateTableItem)
            .Where(s => s != null)
            .ToArray();
        result.TableCreationFlags = new Omni.Ast.TableCreationFlags()
        {
            Default = false,
            IfNotExists = false,
            IsUnlogged = false,
            IsTemporary = false,
            Locality = Omni.LocalityType.Default,
        };

        return result;
    }

    /// <summary>
    /// Only column definitions and table constraints map back. Any other item type returns null.
    /// </summary>
    private Omni.Ast.CreateTableItem ConvertToOmniCreateTableItem(TableItem item)
    {
        switch (item.GetItemType())
        {
            case TableItemType.ColumnDefinition:
                return new Omni.Ast.CreateTableItem(item.TextRange)
                {
                    Column = ToOmniColumnDefinition(item.DefaultValue),
                    Type = Omni.CreateTableItemType.Column,
                };
            case TableItemType.Constraint:
                return new Omni.Ast.CreateTableItem(item.TextRange)
                {
                    TableConstraint = ConvertToOmniTableConstraint(item.Options),
                    Type = Omni.CreateTableItemType.TableConstraint,
                };
            default:
                return null;
        }
    }

    /// <summary>
    /// Only primary and unique keys keep their kind. Every other constraint type becomes Invalid,
    /// with the name and key columns still copied.
    /// </summary>
    private Omni.Ast.TableConstraint ConvertToOmniTableConstraint(TableConstraintNode constraint)
    {
        var result = new Omni.Ast.TableConstraint(constraint.TextRange);
        result.Type = constraint.GetConstraintType() switch
        {
            TableConstraintType.PrimaryKey => Omni.TableConstraintType.PrimaryKey,
            TableConstraintType.UniqueKey => Omni.TableConstraintType.Unique,
            _ => Omni.TableConstraintType.Invalid,
        };
        result.Name = ToOmniIdentifier(constraint.Expression?.ObjectIdentifier);
        result.KeyColumns = constraint.Columns.Select(ToOmniSortItem).ToArray();

        return result;
    }

    /// <summary>
    /// Converts the source query through the same dispatcher. The result must be exactly one
    /// SelectStatement, otherwise this throws. Date-time function columns are then adjusted by
    /// ProcessSelectForCtas before the query is stored as the table's Options.
    /// </summary>
    private CreateTableStatement3 TranspileCreateTableAs(Omni.Ast.CreateTable c)
    {
        var selectTransp = ConvertStatements(c.Select);

        if (selectTransp is not [SelectStatement select])
        {
            throw new TranspilationException("CreateTableAs source did not produce valid output");
        }

        ProcessSelectForCtas(select.SelectClause?.Body);

        var item = new CreateTableStatement3(c.TextRange);
        item.SetTableType(FabricWarehouse.CreateTableType.Select);
        item.TableName = ToInternalFullName(c.Name);
        item.Options = select;

        return item;
    }

    /// <summary>
    /// Walks the query recursively through Inner4 and every clause's Source body. Each select item
    /// whose value is a date-time function call is replaced by a TypedPairNode that pairs the call
    /// with the type from CreateDateTime2DataTypeReference. A null query ends the recursion.
    /// </summary>
    private static void ProcessSelectForCtas(QueryExpression2 select)
    {
        if (select == null)
        {
            return;
        }

        IEnumerable<AssignmentNode2> selItems = select.Query?.SelectClause?.Nodes;

        foreach (var item in selItems ?? Enumerable.Empty<AssignmentNode2>())
        {
            if (item.Value is WrappedExpressionNode a &&
                a.Inner9 is { Name: { } name } &&
                IsDateTimeFunctionName(name))
            {
                item.Value = null;
                item.Value = new TypedPairNode(a.TextRange)
                {
                    Key = a,
                    Value = CreateDateTime2DataTypeReference(),
                };
            }
        }

        ProcessSelectForCtas(select.Inner4);
        foreach (var join in select.Clauses)
        {
            ProcessSelectForCtas(join.Source?.Body);
        }
    }

    /// <summary>
    /// Returns the normalizer's form of DateTime. When the normalizer returns null, it falls back
    /// to DateTime2 with 6 as its first child.
    /// </summary>
    private static DataTypeReference CreateDateTime2DataTypeReference()
    {
        DataTypeReference result = new(TextRange.Empty);
        result.SetDataType(DataType.DateTime);
        DataTypeReference modifiedResult = DataTypeNormalizer2.Normalize(result);

        if (modifiedResult == null)
        {
            modifiedResult = new DataTypeReference(TextRange.Empty);
            modifiedResult.SetDataType(DataType.DateTime2);
            modifiedResult.FirstChild = NumericLiteral.FromValue(6);
        }

        return modifiedResult;
    }

    /// <summary>
    /// Column items become column definitions and table constraints go through
    /// TranspileTableConstraintItem. Indexes and invalid items are dropped, and an unknown item
    /// type throws ArgumentOutOfRangeException.
    /// </summary>
    private TableItem TranspileTableItem(Omni.Ast.CreateTableItem item)
    {
        if (item == null)
        {
            return null;
        }

        switch (item.Type)
        {
            case Omni.CreateTableItemType.Column:
            {
                var result = new TableItem(item.TextRange);
                result.SetItemType(TableItemType.ColumnDefinition);
                result.DefaultValue = ToBaseColumnDefinition(item.Column);
                return result;
            }
            case Omni.CreateTableItemType.TableConstraint:
            {
                return TranspileTableConstraintItem(item);
            }
            case Omni.CreateTableItemType.Index:
            {
                return null;
            }
            case Omni.CreateTableItemType.Invalid:
            {
                return null;
            }
            default:
            {
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), item.Type, StringResolver.GetString(-322485236));
            }
        }
    }

    /// <summary>
    /// Only unique and primary-key table constraints survive, each as a constraint item with its
    /// optional name, its key columns as sort items, and SetIsEnabled(false). A missing constraint
    /// returns null.
    /// </summary>
    private TableItem TranspileTableConstraintItem(Omni.Ast.CreateTableItem item)
    {
        if (item.TableConstraint == null)
        {
            return null;
        }

        if (item.TableConstraint.Type is not (Omni.TableConstraintType.Unique or Omni.TableConstraintType.PrimaryKey))
        {
            return null;
        }

        var constraint = new FlagStatement(item.TextRange);
        constraint.SetConstraintType(item.TableConstraint.Type switch
        {
            Omni.TableConstraintType.Unique => TableConstraintType.UniqueKey,
            Omni.TableConstraintType.PrimaryKey => TableConstraintType.PrimaryKey,
            _ => TableConstraintType.Invalid,
        });
        constraint.Expression = ToTsqlIdentifier(item.TableConstraint.Name)?.ToIdentifier();
        constraint.SetIsEnabled(false);

        foreach (var col in item.TableConstraint.KeyColumns ?? [])
        {
            constraint.Columns.Add(ToBaseSortItem(col));
        }

        var result = new TableItem(item.TextRange);
        result.SetItemType(TableItemType.Constraint);
        result.Options = constraint;

        return result;
    }

    /// <summary>
    /// Only the user name is carried over, and every user is marked as coming from an external
    /// provider.
    /// </summary>
    internal CreateUserTypeStatement[] ConvertCreateUser(Omni.Ast.CreateUser a)
    {
        if (a == null)
        {
            return [];
        }

        CreateUserTypeStatement item = new(a.TextRange)
        {
            Name = ToTsqlIdentifier(a.Name),
        };
        item.SetUserTypeKind(CreateUserType.FromExternalProvider);

        return [item];
    }

    /// <summary>
    /// Falls back to the base type when the normalizer returns null for it.
    /// </summary>
    protected override DataTypeReference ToBaseDataType(Omni.Ast.DataTypeDefinition d)
    {
        var dataType = base.ToBaseDataType(d);
        return DataTypeNormalizer2.Normalize(dataType) ?? dataType;
    }

    /// <summary>
    /// DBCC statements have no counterpart and are dropped by returning no statements.
    /// </summary>
    internal Statement[] SkipDbccStatement(Omni.Ast.DbccStatement d)
    {
        return [];
    }

    /// <summary>
    /// The raised error becomes a single-column SELECT rather than a failing statement. For a
    /// message 'bad', the output is SELECT 'Error raised by RAISERROR/THROW: ' + 'bad' AS Msg.
    /// Without a message, only the fixed text is selected. Print statements are also routed here.
    /// </summary>
    internal Statement[] ConvertRaise(Omni.Ast.Raise s)
    {
        Omni.Ast.Expression message;
        if (s.Message != null)
        {
            message = new Omni.Ast.BinaryExpression(s.TextRange)
            {
                LeftExpression = new Omni.Ast.StringLiteral("Error raised by RAISERROR/THROW: ", s.TextRange),
                RightExpression = s.Message,
                OperatorType = Omni.OperatorType.Addition
            };
        }
        else
        {
            message = new Omni.Ast.StringLiteral("Error raised by RAISERROR/THROW", s.TextRange);
        }

        return TranspileMessageToDatabaseError(message, "Msg", s.TextRange);
    }

    /// <summary>
    /// Builds the same message and SELECT shape as ConvertRaise, for RAISERROR nodes.
    /// </summary>
    internal Statement[] ConvertRaisError(Omni.Ast.RaisError r)
    {
        Omni.Ast.Expression message;
        if (r.Message != null)
        {
            message = new Omni.Ast.BinaryExpression(r.TextRange)
            {
                LeftExpression = new Omni.Ast.StringLiteral("Error raised by RAISERROR/THROW: ", r.TextRange),
                RightExpression = r.Message,
                OperatorType = Omni.OperatorType.Addition
            };
        }
        else
        {
            message = new Omni.Ast.StringLiteral("Error raised by RAISERROR/THROW", r.TextRange);
        }

        return TranspileMessageToDatabaseError(message, "Msg", r.TextRange);
    }

    /// <summary>
    /// Nests the layers SelectStatement → QueryExpressionNode → QueryExpression2 →
    /// QuerySpecification → NodeListNode, which hold one column assignment whose target is named by
    /// column and whose value is the translated message.
    /// </summary>
    private Statement[] TranspileMessageToDatabaseError(Omni.Ast.Expression message, string column, TextRange range)
    {
        var transCol = TranslateExpression(message);
        var resultColumn = new AssignmentNode2(range);
        resultColumn.SetColumnKind(ColumnExpressionType.Standard);
        resultColumn.Value = transCol;
        resultColumn.Target = new SimpleName(column, range);

        var columns = new NodeListNode(range);
        columns.Nodes.Add(resultColumn);

        var items = new QuerySpecification(range)
        {
            SelectClause = columns
        };

        var queryExpression = new QueryExpression2(range)
        {
            Query = items,
        };

        var queryBody = new QueryExpressionNode(range)
        {
            Body = queryExpression,
        };

        var selectStatement = new SelectStatement(range)
        {
            SelectClause = queryBody
        };

        return [selectStatement];
    }

    /// <summary>
    /// Rejects listed function names first, then any row_number that has parameters, before the
    /// base conversion runs. Aliases are applied after the conversion, to the converted result.
    /// </summary>
    internal override QueryOptionsNode ToInternalStandardFunction(Omni.Ast.StandardFunctionExpression s)
    {
        var name = s.Name.ObjectName;
        if (UnsupportedFunctionNames.Contains(name))
        {
            throw new TranspilationException(StringResolver.GetString(-322503847) + name + StringResolver.GetString(-322484352));
        }

        // A row_number call with zero parameters passes this check. Any parameter at all makes it
        // throw.
        if (name.Equals("row_number", StringComparison.OrdinalIgnoreCase) &&
            s.Parameters.Length > 0)
        {
            throw new TranspilationException($"Transpiler can only process 'row_number' if used directly in a select (not within another function)");
        }

        var result = base.ToInternalStandardFunction(s);

        ApplyFunctionAlias(result);

        return result;
    }

    /// <summary>
    /// Parameterless built-ins in the rejected set throw. All others go through the base conversion
    /// unchanged.
    /// </summary>
    internal override WrappedExpressionNode ToBaseBuiltInFunction(Omni.Ast.BuiltInFunctionWithoutParameters s)
    {
        var name = s.Name.ObjectName;
        if (UnsupportedBuiltInFunctionNames.Contains(name))
        {
            throw new TranspilationException(StringResolver.GetString(-322503847) + name + StringResolver.GetString(-322484352));
        }

        return base.ToBaseBuiltInFunction(s);
    }

    /// <summary>
    /// Composite and object types become a Standard table with one column per attribute, typed from
    /// the attribute's type name. Other type kinds throw, as does an empty part list or any part
    /// that is not an attribute.
    /// </summary>
    internal Statement[] ConvertCreateType(Omni.Ast.CreateType c)
    {
        if (c.Type != Omni.TypeType.Composite && c.Type != Omni.TypeType.Object)
        {
            throw new TranspilationNotImplementedException(nameof(c.Type) + " = scalar/union");
        }

        var src = c.CompositeItemParts;
        if (src == null || src.Length <= 0 || src.Any(p => p.Type != Omni.CompositeItemPartType.Attribute))
        {
            throw new TranspilationNotImplementedException("Composite type: with no parts/invalid parts");
        }

        CreateTableStatement3 item = new(c.TextRange);
        item.SetTableType(FabricWarehouse.CreateTableType.Standard);
        item.TableName = ToInternalFullName(c.Name);

        foreach (var itm in src)
        {
            // The column name is the last part of the attribute's name. An attribute without a
            // name throws.
            var colName = ToInternalFullName(itm.Name)?.ObjectIdentifier?.Name ?? throw new TranspilationNotImplementedException("Composite Item Part: with no name");

            var tableItem = new TableItem(itm.TextRange);
            tableItem.SetItemType(TableItemType.ColumnDefinition);
            tableItem.DefaultValue = ColumnDefinitionNode2.Create(colName, ToBaseDataType(itm.TypeName));
            item.Columns.Add(tableItem);
        }

        return [item];
    }

    /// <summary>
    /// Package specifications are dropped. Their routines are produced from the package body
    /// instead.
    /// </summary>
    internal Statement[] SkipCreatePackage(Omni.Ast.CreatePackage s)
    {
        return [];
    }

    /// <summary>
    /// Each procedure or function in the body's declare section becomes a standalone routine in the
    /// package's schema, named package_member. For example, procedure load in package s.pkg becomes
    /// s.pkg_load. Other declare-section members are ignored, and a body without a package name
    /// yields nothing.
    /// </summary>
    internal Statement[] ConvertCreatePackageBody(Omni.Ast.CreatePackageBody b)
    {
        var src = b.PackageBodySource?.PackageName;
        if (src == null)
        {
            return [];
        }

        var packageSchema = src.Parent?.Name;
        var packageName = src.ObjectName;

        var items = new List<Statement>();

        foreach (var member in b.PackageBodySource.DeclareSection?.Items ?? [])
        {
            if (member is Omni.Ast.ProcedureDefinition proc)
            {
                items.AddRange(ConvertProcedure(ToCreateProcedure(proc, packageSchema, packageName)));
            }
            else if (member is Omni.Ast.FunctionDefinition func)
            {
                items.AddRange(ConvertFunction(ToCreateFunction(func, packageSchema, packageName)));
            }
        }

        return items.ToArray();
    }

    /// <summary>
    /// The new name is packageName_memberName under schemaName, and the member's parameters are
    /// reused as they are.
    /// </summary>
    private static Omni.Ast.CreateProcedure ToCreateProcedure(Omni.Ast.ProcedureDefinition d, string schemaName, string packageName)
    {
        var newName = $"{packageName}_{d.Name.Name}";

        var result = new Omni.Ast.CreateProcedure(d.TextRange)
        {
            Name = Omni.Ast.FullName.Build(schemaName, newName),
            Parameters = d.ParameterDeclarations,
            BodyStatements = TransformPackageDeclareSection(d.DeclareSection, d.BodyStatements, d.TextRange),
        };

        return result;
    }

    /// <summary>
    /// Builds a standalone function the same way, rebuilding the return type from the member's
    /// return type, name and cast type.
    /// </summary>
    private static Omni.Ast.CreateFunction ToCreateFunction(Omni.Ast.FunctionDefinition d, string schemaName, string packageName)
    {
        var newName = $"{packageName}_{d.Name.Name}";

        var result = new Omni.Ast.CreateFunction(d.TextRange)
        {
            Name = Omni.Ast.FullName.Build(schemaName, newName),
            Parameters = d.ParameterDeclarations,
            ReturnType = new Omni.Ast.DataTypeDefinition(d.TextRange)
            {
                Type = d.ReturnDataType.Type,
                UserTypeName = d.ReturnDataType.Name,
                SuffixCast = d.ReturnDataType.CastType,
            },
            BodyStatements = TransformPackageDeclareSection(d.DeclareSection, d.BodyStatements, d.TextRange),
        };

        return result;
    }

    /// <summary>
    /// Always returns a single block. When the body is already one block, it is rebuilt with the
    /// member's declare section, or the block's own declare section when the member has none, and
    /// the catch and exception handlers are kept. Any other body is wrapped in a new block with the
    /// member's declare section.
    /// </summary>
    private static Omni.Ast.Statement[] TransformPackageDeclareSection(Omni.Ast.DeclareSection ds, Omni.Ast.Statement[] stmts, TextRange txtRng)
    {
        if (stmts != null &&
            stmts.Length == 1 &&
            stmts[0] is Omni.Ast.Block b)
        {
            var blck = new Omni.Ast.Block(b.TextRange)
            {
                Declare = ds ?? b.Declare,
                Statements = b.Statements,
                CatchStatements = b.CatchStatements,
                ExceptionHandler = b.ExceptionHandler,
            };

            return [blck];
        }

        var block = new Omni.Ast.Block(txtRng)
        {
            Declare = ds,
            Statements = stmts,
            CatchStatements = null,
            ExceptionHandler = null,
        };

        return [block];
    }

    /// <summary>
    /// Turns an assignment into a local-variable SET. Only an unqualified target is accepted,
    /// either a bare SimpleName or a full name with only the object part set. For example, x := 1
    /// becomes SET x = 1, while a target such as s.x throws.
    /// </summary>
    internal Statement[] ConvertAssignment(Omni.Ast.AssignmentStatement a)
    {
        var tgt = TranslateExpression(a.Target);

        SimpleName target = tgt switch
        {
            FullyQualifiedNameNode
            {
                ServerIdentifier: null,
                DatabaseIdentifier: null,
                SchemaIdentifier: null,
                ObjectIdentifier: { } objectName
            } => objectName,
            SimpleName name => name,
            _ => null,
        };

        if (target == null)
        {
            throw new TranspilationNotImplementedException("Target value was not valid");
        }

        var setStatement = new WrappedNode3(a.TextRange)
        {
            LanguageLiteral = target,
            AnsiNullsOption = TranslateExpression(a.Expression),
        };
        setStatement.SetSetKind(SetType.LocalVarOperation);
        setStatement.SetAssignmentKind(AssignmentOperatorType.Assignment);

        Statement[] statements =
        [
            setStatement
        ];

        return statements;
    }

    /// <summary>
    /// Only a range loop with exactly one iterand is handled, and anything else throws. FOR i IN
    /// 1..3 becomes DECLARE i INT = 1 and then a ConditionalStatement7 guarded by i &lt;= 3 around
    /// the body followed by SET i = i + 1. With REVERSE, i starts at 3, the guard is i &gt;= 1 and
    /// the step is subtracted.
    /// </summary>
    internal Statement[] ConvertForLoop(Omni.Ast.ForLoopStatement s)
    {
        if (s.Iterator.Sequence is not { Type: Omni.IterationSequenceType.Range, Range: {} range } ||
            s.Iterator.Iterands is not [{ } iterand2])
        {
            throw new TranspilationNotImplementedException("Non-integer ranges");
        }

        var iterand = ToTsqlIdentifier(iterand2).Name;
        var reverse = s.Iterator.Sequence.Reverse;

        var lower = TranslateExpression(range.Start);
        var upper = TranslateExpression(range.End);
        // The step defaults to the literal 1 when the range gives none.
        SqlExpression step = range.Step == null ? NumericLiteral.FromValue(1) : TranslateExpression(range.Step);

        var createIterator = BaseTSqlTransformations.CreateVariableDeclaration(iterand, DataTypeReference.Create(DataType.Int), reverse ? upper : lower);
        var loopCondition = BinaryExpression2.Create(FullyQualifiedNameNode.CreateFromObject(iterand), reverse ? OperatorType.GreaterThanOrEqual : OperatorType.LessThanOrEqual, reverse ? lower : upper);

        StatementBlock3 body = new(s.TextRange);

        // Each source statement can translate to several statements or to none, so the results are
        // flattened into the body.
        body.Statements.AddRange(s.Statements.SelectMany(TranspileStatements));

        // The step update is appended after the translated body, so it runs last on every pass.
        var increment = new WrappedNode3(s.TextRange)
        {
            LanguageLiteral = SimpleName.Create(iterand),
            AnsiNullsOption = BinaryExpression2.Create(FullyQualifiedNameNode.CreateFromObject(iterand), reverse ? OperatorType.Subtraction : OperatorType.Addition, step),
        };
        increment.SetSetKind(SetType.LocalVarOperation);
        increment.SetAssignmentKind(AssignmentOperatorType.Assignment);
        body.Statements.Add(increment);

        return [createIterator, new ConditionalStatement7(s.TextRange) { Condition = loopCondition, ThenStatement = body }];
    }

    /// <summary>
    /// After the base conversion, each procedure has its variable references renamed against its
    /// parameters and then its conflicting names prefixed, in that order.
    /// </summary>
    internal Statement[] ConvertProcedure(Omni.Ast.CreateProcedure a)
    {
        var createProcedures = ToTsqlCreateProcedure(a);

        foreach (var proc in createProcedures)
        {
            BaseTSqlTransformations.RenameVariableReferences(proc, proc.ProcedureParameters);
            BaseTSqlTransformations.PrefixConflictingNames(proc, proc.ProcedureParameters);
        }

        return createProcedures;
    }

    /// <summary>
    /// Applies the same rename-then-prefix pass to functions, using the function's parameters.
    /// </summary>
    internal Statement[] ConvertFunction(Omni.Ast.CreateFunction a)
    {
        var createFunctions = ToTsqlCreateFunction(a);

        foreach (var proc in createFunctions)
        {
            BaseTSqlTransformations.RenameVariableReferences(proc, proc.Parameters);
            BaseTSqlTransformations.PrefixConflictingNames(proc, proc.Parameters);
        }

        return createFunctions;
    }

    /// <summary>
    /// A sequence is emulated by three statements built from the first converted sequence: a
    /// backing table, a function and a procedure. No converted sequence yields no statements.
    /// </summary>
    internal Statement[] ConvertCreateSequence(Omni.Ast.CreateSequence s)
    {
        var seq = ToTsqlCreateSequence(s)?.FirstOrDefault();

        if (seq == null)
        {
            return [];
        }

        var table = TranspileCreateSequence(seq);
        var function = BaseTSqlTransformations.BuildSequenceFunction<WrappedNode3>(seq);
        var procedure = BaseTSqlTransformations.BuildSequenceProcedure<WrappedNode3>(seq);
        return [table, function, procedure];
    }

    /// <summary>
    /// The backing table takes the sequence's own name. It has four columns typed as the sequence's
    /// data type (see BuildColumnItem) and a fifth bit column.
    /// </summary>
    private static CreateTableStatement3 TranspileCreateSequence(CreateSequenceStatement2 s)
    {
        CreateTableStatement3 result = new(s.TextRange);
        result.SetTableType(FabricWarehouse.CreateTableType.Standard);
        result.TableName = s.SequenceName;

        TableItem[] columns = new TableItem[5];
        columns[0] = BuildColumnItem(StringResolver.GetString(-322465021), s);
        columns[1] = BuildColumnItem(StringResolver.GetString(-322464977), s);
        columns[2] = BuildColumnItem(StringResolver.GetString(-322464929), s);
        columns[3] = BuildColumnItem(StringResolver.GetString(-322523523), s);

        var cacheColumn = new TableItem(TextRange.Empty);
        cacheColumn.SetItemType(TableItemType.ColumnDefinition);
        cacheColumn.DefaultValue = ColumnDefinitionNode2.Create(StringResolver.GetString(-322464945), DataTypeReference.Create(DataType.Bit));
        columns[4] = cacheColumn;

        result.Columns.AddRange(columns);

        return result;
    }

    /// <summary>
    /// COPY INTO back to a bulk insert, the reverse of ConvertBulkInsert: the table, the first
    /// source file and the FIRSTROW, MAXERRORS and FILE_TYPE options. The column list, further
    /// files and other options have no Omni slot and are left out.
    /// </summary>
    internal Omni.Ast.Statement ConvertToOmniStatement(TableDefinitionStatement copyInto) => new Omni.Ast.BulkInsert(copyInto.TextRange)
    {
        TableOrViewName = ToOmniFullName(copyInto.TableName),
        DataFile = copyInto.Literals.Count > 0 ? ToOmniStringLiteral(copyInto.Literals[0]) : null,
        Options = copyInto.References.Select(o => o.GetOptionType() switch
        {
            FabricWarehouse.CopyIntoOptionType.FirstRow => new Omni.Ast.BulkInsertOption(o.TextRange) { Type = Omni.BulkInsertOptionType.FirstRow, FirstRow = ToOmniExpression(o.OptionValue) },
            FabricWarehouse.CopyIntoOptionType.MaxErrors => new Omni.Ast.BulkInsertOption(o.TextRange) { Type = Omni.BulkInsertOptionType.MaxErrors, MaxErrors = ToOmniExpression(o.OptionValue) },
            FabricWarehouse.CopyIntoOptionType.FileType => new Omni.Ast.BulkInsertOption(o.TextRange) { Type = Omni.BulkInsertOptionType.DataFileType, DataFileType = ToOmniStringLiteral(o.OptionName) },
            _ => null,
        }).Where(o => o != null).ToArray(),
    };

    /// <summary>
    /// CREATE INDEX in the slots the parser fills: the index name in Table, the table in Source,
    /// the key columns in IncludedColumns, or in Columns for a clustered columnstore index.
    /// </summary>
    internal Omni.Ast.Statement ConvertToOmniStatement(AlterIndexStatement2 index) => new Omni.Ast.CreateIndex(index.TextRange)
    {
        Name = ToOmniIdentifier(index.Table?.ObjectIdentifier),
        Type = index.GetIndexType() switch
        {
            IndexType.Unique => Omni.IndexType.Unique,
            IndexType.ClusteredColumnstore => Omni.IndexType.ClusteredColumnstore,
            IndexType.NonClusteredColumnstore => Omni.IndexType.NonClusteredColumnstore,
            _ => Omni.IndexType.Standard,
        },
        OnTable = ToOmniFullName(index.Source),
        OnColumns = index.Columns.Count > 0 ? index.Columns.Select(WrapAsDescendableExpression).ToArray() : index.IncludedColumns.Select(ToOmniSortItem).ToArray(),
    };

    /// <summary>
    /// CREATE DATABASE (its node keeps the name in CopyTargetNode), by name as the SQL Server converter does.
    /// </summary>
    internal Omni.Ast.Statement ConvertToOmniStatement(CopyIntoStatement database) => new Omni.Ast.CreateDatabase(database.TextRange)
    {
        Name = ToOmniFullName(database.CopyTargetNode),
    };

    /// <summary>
    /// CREATE MATERIALIZED VIEW back to its Omni node, the reverse of ConvertCreateMaterializedView;
    /// the distribution option has no Omni slot.
    /// </summary>
    internal Omni.Ast.Statement ConvertToOmniStatement(CreateViewStatement2 view) => new Omni.Ast.CreateMaterializedView(view.TextRange)
    {
        TableName = ToOmniFullName(view.Name),
        Query = ToOmniSelect(view.Body)?.Subquery,
    };

    /// <summary>
    /// RENAME OBJECT old TO new (the parser keeps the old name in NewName and the new one in
    /// OldName). Omni has a node for table renames only: database and column renames throw.
    /// </summary>
    internal Omni.Ast.Statement ConvertToOmniStatement(RenameStatement2 rename) => rename.GetRenameKind() == FabricWarehouse.RenameType.Table
        ? new Omni.Ast.RenameTable(rename.TextRange)
        {
            Items = [new Omni.Ast.RenameTableItem(rename.TextRange) { OldName = ToOmniFullName(rename.NewName), NewName = ToOmniFullName(rename.OldName) }],
        }
        : throw new TranspilationNotImplementedException(rename.NodeName, rename.TextRange, "Omni has no node for this rename");

    /// <summary>
    /// Converts in the reverse direction, from warehouse statements back to the neutral tree, for
    /// the listed types, and hands all other types to the base. NotImplementedException and
    /// TranspilationException propagate unchanged. Any other exception is rewrapped with the node
    /// name, message and stack trace, and the original is kept as the inner exception.
    /// </summary>
    public Omni.Ast.Statement ConvertToOmniStatement(Statement statement)
    {
        try
        {
            return statement switch
            {
                CreateTableStatement3 createTable => ConvertToOmniCreateTable(createTable),
                TableDefinitionStatement tableDefinition => ConvertToOmniStatement(tableDefinition),
                AlterIndexStatement2 alterIndex => ConvertToOmniStatement(alterIndex),
                CopyIntoStatement copyInto => ConvertToOmniStatement(copyInto),
                CreateViewStatement2 createView => ConvertToOmniStatement(createView),
                RenameStatement2 rename => ConvertToOmniStatement(rename),
                _ => base.ConvertStatement2(statement),
            };
        }
        catch (Exception ex) when (ex is not NotImplementedException && ex is not TranspilationException)
        {
            throw new Exception(
                StringResolver.GetString(-322488173) + statement.NodeName +
                StringResolver.GetString(-322488134) + ex.Message +
                StringResolver.GetString(-322440074) + ex.StackTrace,
                ex);
        }
    }

    /// <summary>
    /// Public entry point that delegates directly to the dispatcher.
    /// </summary>
    public Statement[] ConvertStatements(Omni.Ast.Statement statement)
    {
        return ConvertStatement(statement);
    }

    /// <summary>
    /// The first matching case wins. Skip* handlers return empty arrays, which removes the
    /// statement from the output, and unmatched nodes go to the base converter. Print is passed to
    /// ConvertRaise, so it is emitted as a message SELECT. Exceptions are wrapped as in
    /// ConvertToOmniStatement.
    /// </summary>
    internal override Statement[] ConvertStatement(Omni.Ast.Statement statement)
    {
        try
        {
            return statement switch
            {
                Omni.Ast.CreateTable createTable => ConvertCreateTableStatements(createTable),
                Omni.Ast.BulkInsert bulkInsert => ConvertBulkInsert(bulkInsert),
                Omni.Ast.CreateUser createUser => ConvertCreateUser(createUser),
                Omni.Ast.DbccStatement dbcc => SkipDbccStatement(dbcc),
                Omni.Ast.CreateIndex createIndex => SkipCreateIndex(createIndex),
                Omni.Ast.SqlPlus sqlPlus => SkipSqlPlus(sqlPlus),
                Omni.Ast.CreateTrigger createTrigger => SkipCreateTrigger(createTrigger),
                Omni.Ast.CreateSequence createSequence => ConvertCreateSequence(createSequence),
                Omni.Ast.AssignmentStatement assignment => ConvertAssignment(assignment),
                Omni.Ast.ForLoopStatement forLoop => ConvertForLoop(forLoop),
                Omni.Ast.CreateProcedure createProcedure => ConvertProcedure(createProcedure),
                Omni.Ast.CreateFunction createFunction => ConvertFunction(createFunction),
                Omni.Ast.CreatePackage createPackage => SkipCreatePackage(createPackage),
                Omni.Ast.CreatePackageBody createPackageBody => ConvertCreatePackageBody(createPackageBody),
                Omni.Ast.CreateType createType => ConvertCreateType(createType),
                Omni.Ast.CreateMaterializedView materializedView => ConvertCreateMaterializedView(materializedView),
                Omni.Ast.BeginTran beginTran => SkipBeginTran(beginTran),
                Omni.Ast.CommitTran commitTran => SkipCommitTran(commitTran),
                Omni.Ast.RollbackTran rollbackTran => SkipRollbackTran(rollbackTran),
                Omni.Ast.Savepoint savepoint => SkipSavepoint(savepoint),
                Omni.Ast.Print print => ConvertRaise(new Omni.Ast.Raise(print.TextRange) { Message = print.Expressions?.FirstOrDefault() }),
                Omni.Ast.RaisError raisError => ConvertRaisError(raisError),
                Omni.Ast.Raise raise => ConvertRaise(raise),
                _ => base.ConvertStatement(statement),
            };
        }
        catch (Exception ex) when (ex is not NotImplementedException && ex is not TranspilationException)
        {
            throw new Exception(
                StringResolver.GetString(-322488157) + statement.NodeName +
                StringResolver.GetString(-322508289) + ex.Message +
                StringResolver.GetString(-322440074) + ex.StackTrace,
                ex);
        }
    }

    /// <summary>
    /// Transaction control statements are dropped, and the statements between them are emitted
    /// without transaction boundaries.
    /// </summary>
    internal Statement[] SkipBeginTran(Omni.Ast.BeginTran a)
    {
        return [];
    }

    internal Statement[] SkipCommitTran(Omni.Ast.CommitTran a)
    {
        return [];
    }

    internal Statement[] SkipRollbackTran(Omni.Ast.RollbackTran a)
    {
        return [];
    }

    internal Statement[] SkipSavepoint(Omni.Ast.Savepoint a)
    {
        return [];
    }

    /// <summary>
    /// Index, SQL*Plus and trigger statements are likewise dropped without output.
    /// </summary>
    internal Statement[] SkipCreateIndex(Omni.Ast.CreateIndex a)
    {
        return [];
    }

    internal Statement[] SkipSqlPlus(Omni.Ast.SqlPlus a)
    {
        return [];
    }

    internal Statement[] SkipCreateTrigger(Omni.Ast.CreateTrigger a)
    {
        return [];
    }

    /// <summary>
    /// Creates a sequence-table column whose type is the sequence's data type, or Int when the
    /// sequence has no Options.
    /// </summary>
    internal static TableItem BuildColumnItem(string name, CreateSequenceStatement2 sequence)
    {
        var result = new TableItem(TextRange.Empty);
        result.SetItemType(TableItemType.ColumnDefinition);
        result.DefaultValue = ColumnDefinitionNode2.Create(name, DataTypeReference.Create(sequence.Options?.GetDataType() ?? DataType.Int));

        return result;
    }
}
