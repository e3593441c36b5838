/*
 * Translates schema statements between the Sybase syntax tree and the neutral Omni tree, in both
 * directions. TranslateStatementNode and TranslateOmniStatement are the entry points: each
 * switches on the concrete statement type and dispatches to a per-statement converter, handing
 * anything else to the base class. Those converters then descend through shared helpers for
 * tables, columns, constraints, data types and expressions. The To* methods that read one tree's
 * fields are paired with the ones that write them, so a field's meaning must stay the same in both
 * directions. For example, a check constraint's expression lives in DataType.Operand on the Sybase
 * side.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;

internal sealed partial class TsqlToOmniTranslator : AstConverter
{
    /// <summary>
    /// Maps each Sybase column constraint kind one to one onto its Omni counterpart, so ForeignKey
    /// becomes Referential and UniqueKey becomes Unique. Any other enum value throws
    /// ArgumentOutOfRangeException rather than producing a guessed kind.
    /// </summary>
    private Parser.Omni.ColumnConstraintType ToOmniColumnConstraintType(Parser.TSQL.Base.ColumnConstraintType a)
    {
        return a switch
        {
            Parser.TSQL.Base.ColumnConstraintType.PrimaryKey => Parser.Omni.ColumnConstraintType.PrimaryKey,
            Parser.TSQL.Base.ColumnConstraintType.ForeignKey => Parser.Omni.ColumnConstraintType.Referential,
            Parser.TSQL.Base.ColumnConstraintType.Check => Parser.Omni.ColumnConstraintType.Check,
            Parser.TSQL.Base.ColumnConstraintType.Default => Parser.Omni.ColumnConstraintType.Default,
            Parser.TSQL.Base.ColumnConstraintType.Nullability => Parser.Omni.ColumnConstraintType.Nullability,
            Parser.TSQL.Base.ColumnConstraintType.UniqueKey => Parser.Omni.ColumnConstraintType.Unique,
            _ => throw new ArgumentOutOfRangeException(nameof(a), a, null)
        };
    }

    /// <summary>
    /// Builds an Omni aggregate call for an approximate-percentile function: the percentile is the
    /// single argument and the optional ORDER BY becomes a WITHIN GROUP clause. For example, a
    /// continuous kind ordered by a column yields APPROX_PERCENTILE_CONT(p) WITHIN GROUP (ORDER BY
    /// col).
    /// </summary>
    internal Parser.Omni.Ast.SetFunctionExpression ConvertSetFunction(ApproxPercentileFunction a)
    {
        string name = a.GetKind() switch
        {
            Parser.TSQL.Sybase.ApproxPercentileFunctionType.ApproxPercentileCont => "APPROX_PERCENTILE_CONT",
            Parser.TSQL.Sybase.ApproxPercentileFunctionType.ApproxPercentileDisc => "APPROX_PERCENTILE_DISC",
            _ => throw new ArgumentOutOfRangeException(nameof(a.GetKind), a.GetKind(), null)
        };

        Parser.Omni.Ast.Expression argument = ToOmniExpression(a.Percentile);

        // A missing percentile throws TranspilationException, which the statement-level wrappers
        // let through unchanged rather than wrapping.
        if (argument == null)
        {
            throw new TranspilationException("Argument is missing in ApproxPercentileFunction");
        }

        Parser.Omni.Ast.SetFunctionExpression result = new(a.TextRange)
        {
            Name = Parser.Omni.Ast.Identifier.Build(name),
            Type = Parser.Omni.SetFunctionExpressionType.AggregateOrAnalytic,
            Expressions = [argument]
        };

        Parser.Omni.Ast.OrderByClause orderBy = ToOmniOrderByClause(a.Order);

        // WITHIN GROUP is attached only when an ORDER BY was converted; with no ordering it stays
        // null rather than holding an empty clause.
        result.WithinGroup = orderBy == null
            ? null
            : new Parser.Omni.Ast.WithinGroupClause(TextRange.Empty)
            {
                OrderBy = orderBy
            };

        return result;
    }

    /// <summary>
    /// Converts an Omni column constraint into a ColumnDefinition2, storing each part in the slot
    /// that ToOmniColumnConstraint reads it back from. The constraint name goes into Expression
    /// (null when unnamed). Any Omni kind other than these six throws ArgumentOutOfRangeException.
    /// </summary>
    internal ColumnDefinition2 ToTsqlColumnConstraint(Parser.Omni.Ast.ColumnConstraint a)
    {
        var result = new ColumnDefinition2(a.TextRange);

        switch (a.Type)
        {
            case Parser.Omni.ColumnConstraintType.Nullability:
                result.SetConstraintType(Parser.TSQL.Base.ColumnConstraintType.Nullability);
                // NotNull is carried as the nullable flag on the Sybase node. The columns, file
                // group and clustering are copied along with it when the Omni node has them.
                result.SetNullable(a.NotNull);
                result.Expression = ToInternalFullName(a.Name?.AsFullName());
                result.Constraints.AddRange(a.Columns.Select(ToBaseSortItem));
                result.ComputedExpression = ToTsqlIdentifier(a.FileGroup);
                result.SetKeyClusteredType(ToBaseKeyClusteredType(a.KeyClustered));
                break;

            // A unique constraint carries only its name and kind here; no key columns are copied.
            case Parser.Omni.ColumnConstraintType.Unique:
                result.Expression = ToInternalFullName(a.Name?.AsFullName());
                result.SetConstraintType(Parser.TSQL.Base.ColumnConstraintType.UniqueKey);
                break;

            case Parser.Omni.ColumnConstraintType.PrimaryKey:
                result.SetConstraintType(Parser.TSQL.Base.ColumnConstraintType.PrimaryKey);
                // Index options are copied whenever there is at least one.
                if (a.IndexOptions is { Length: > 0 })
                {
                    result.Options.AddRange(a.IndexOptions.Select(ToTsqlIndexOption));
                }

                result.SetKeyClusteredType(ToBaseKeyClusteredType(a.KeyClustered));
                result.Expression = ToInternalFullName(a.Name?.AsFullName());

                // Key columns are copied whenever there is at least one.
                if (a.Columns is { Length: > 0 })
                {
                    result.Constraints.AddRange(a.Columns.Select(ToBaseSortItem));
                }

                result.ComputedExpression = ToTsqlIdentifier(a.FileGroup);
                break;

            case Parser.Omni.ColumnConstraintType.Referential:
                result.Expression = ToInternalFullName(a.Name?.AsFullName());
                result.SetConstraintType(Parser.TSQL.Base.ColumnConstraintType.ForeignKey);
                // The reference becomes a ForeignKeyConstraint stored in Identity. It holds the
                // referenced table and a single referenced column, or none.
                ForeignKeyConstraint foreignKey = new ForeignKeyConstraint(a.References.TextRange);
                foreignKey.ReferencedTable = ToInternalFullName(a.References.ReferencedTable);
                // NOT FOR REPLICATION is always cleared, because the Omni column reference has no
                // such flag.
                foreignKey.SetNotForReplication(false);
                // An absent Omni action becomes the default enum value. ToOmniColumnConstraint
                // turns that default back into a null action, so the absence survives a round
                // trip.
                foreignKey.SetDeleteAction(a.References.DeleteAction != null
                    ? ToTsqlForeignKeyAction(a.References.DeleteAction.Type)
                    : default);
                foreignKey.SetUpdateAction(a.References.UpdateAction != null
                    ? ToTsqlForeignKeyAction(a.References.UpdateAction.Type)
                    : default);
                result.Identity = foreignKey;
                if (a.References.ReferencedColumn != null)
                {
                    var referencedColumn = new SimpleName(a.References.ReferencedColumn.TextRange);
                    referencedColumn.Name = a.References.ReferencedColumn.Name;
                    result.Identity.ReferencedColumns.Add(referencedColumn);
                }
                break;

            case Parser.Omni.ColumnConstraintType.Check:
                result.Expression = ToInternalFullName(a.Name?.AsFullName());
                result.SetConstraintType(Parser.TSQL.Base.ColumnConstraintType.Check);
                // The check expression is wrapped in an unflagged FlaggedChildNode and stored in
                // DataType. ToOmniColumnConstraint reads it back from DataType.Operand.
                var checkExpression = new FlaggedChildNode(a.CheckExpression.TextRange);
                checkExpression.Operand = TranslateExpression(a.CheckExpression);
                checkExpression.SetFlagged(false);
                result.DataType = checkExpression;
                break;

            // A default given as a constraint (as Teradata gives it) becomes a Default option, as
            // a Default attribute does in WithColumnConstraints.
            case Parser.Omni.ColumnConstraintType.Default:
                result.Expression = ToInternalFullName(a.Name?.AsFullName());
                result.SetConstraintType(Parser.TSQL.Base.ColumnConstraintType.Default);
                result.Reference = new NotForReplicationClause(a.TextRange) { Option = TranslateExpression(a.Default) };
                break;

            default:
                throw new ArgumentOutOfRangeException();
        }

        return result;
    }

    /// <summary>
    /// Converts a Sybase column constraint into an Omni one. The name is taken through ?.Obj, so an
    /// unnamed constraint gets a null Name.
    /// </summary>
    internal Parser.Omni.Ast.ColumnConstraint ToOmniColumnConstraint(ColumnDefinition2 a)
    {
        Parser.Omni.Ast.ColumnConstraint result = new(a.TextRange)
        {
            Name = ToOmniFullName(a.Expression)?.Obj,
            Type = ToOmniColumnConstraintType(a.GetConstraintType())
        };

        // Only key, foreign-key and check constraints have a body to convert. Default and
        // Nullability still map to an Omni type above, but they throw here. That is why
        // ToOmniColumnDefinition filters Default out before calling this.
        switch (a.GetConstraintType())
        {
            case Parser.TSQL.Base.ColumnConstraintType.PrimaryKey:
            case Parser.TSQL.Base.ColumnConstraintType.UniqueKey:
                result.Columns = a.Constraints
                    .Select(ToOmniSortItem)
                    .ToArray();
                break;

            case Parser.TSQL.Base.ColumnConstraintType.ForeignKey:
                ForeignKeyConstraint foreignKey = a.Identity;
                result.Columns = a.Constraints
                    .Select(ToOmniSortItem)
                    .ToArray();
                // A delete action equal to the enum default is treated as "not specified" and left
                // null. The update action follows the same rule.
                result.References = new Parser.Omni.Ast.ColumnReferencesClause(foreignKey.TextRange)
                {
                    ReferencedTable = ToOmniFullName(foreignKey.ReferencedTable),
                    ReferencedColumn = ToOmniIdentifier(foreignKey.ReferencedColumns.FirstOrDefault()),
                    DeleteAction = (foreignKey.GetDeleteAction() == default)
                        ? null
                        : new Parser.Omni.Ast.ForeignKeyAction(foreignKey.TextRange)
                        {
                            Type = ToOmniReferentialActionType(foreignKey.GetDeleteAction())
                        },
                    UpdateAction = (foreignKey.GetUpdateAction() == default)
                        ? null
                        : new Parser.Omni.Ast.ForeignKeyAction(foreignKey.TextRange)
                        {
                            Type = ToOmniReferentialActionType(foreignKey.GetUpdateAction())
                        }
                };
                break;
            case Parser.TSQL.Base.ColumnConstraintType.Check:
                // Reads the check expression from DataType.Operand, where ToTsqlColumnConstraint
                // stores it.
                result.CheckExpression = ToOmniExpression(a.DataType.Operand);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }

        return result;
    }

    /// <summary>
    /// Assembles an Omni column definition from a Sybase column node by splitting its options.
    /// Default options become a Default attribute, and all other options become constraints. An
    /// explicit NULL or NOT NULL adds a Nullability constraint, and Extra adds an Identity
    /// attribute.
    /// </summary>
    protected override Parser.Omni.Ast.ColumnDefinition ToOmniColumnDefinition(ColumnDefinitionNode2 a)
    {
        List<Parser.Omni.Ast.ColumnConstraint> constraints = a.Options
            .Where(x => x.GetConstraintType() != Parser.TSQL.Base.ColumnConstraintType.Default)
            .Select(ToOmniConstraintNode)
            .ToList();

        Parser.TSQL.Base.NullabilityType nullability = a.GetNullability();

        // Only an explicit NULL or NOT NULL adds a constraint. Any other nullability value adds
        // nothing, so the column's nullability stays unspecified in Omni.
        if (nullability is Parser.TSQL.Base.NullabilityType.NotNull or Parser.TSQL.Base.NullabilityType.Null)
        {
            constraints.Add(new Parser.Omni.Ast.ColumnConstraint(a.TextRange)
            {
                Type = Parser.Omni.ColumnConstraintType.Nullability,
                NotNull = a.GetNullability() == Parser.TSQL.Base.NullabilityType.NotNull
            });
        }

        List<Parser.Omni.Ast.ColumnAttribute> attributes = [];

        // Only the first Default option is used; any further Default options are dropped.
        NotForReplicationClause attrDef =
            a.Options.FirstOrDefault(x => x.GetConstraintType() == Parser.TSQL.Base.ColumnConstraintType.Default)?.Reference;

        if (attrDef is not null)
        {
            attributes.Add(new Parser.Omni.Ast.ColumnAttribute(attrDef.TextRange)
            {
                DefaultExpression = ToOmniExpression(attrDef.Option),
                Type = Parser.Omni.ColumnAttributeType.Default
            });
        }

        if (a.Extra is not null)
        {
            attributes.Add(new Parser.Omni.Ast.ColumnAttribute(a.Extra.TextRange)
            {
                Identity = ToOmniIdentityFunction(a.Extra),
                Type = Parser.Omni.ColumnAttributeType.Identity
            });
        }

        return new Parser.Omni.Ast.ColumnDefinition(a.TextRange)
        {
            Name = ToOmniIdentifier(a.Name),
            DataType = ToOmniDataTypeSpec((DataTypeSpec)a.DataType) ?? new Parser.Omni.Ast.DataTypeDefinition(TextRange.Empty)
            {
                Type = OmniType.Int
            },
            ComputedExpression = ToOmniExpression(a.Collation),
            Index = ToOmniColumnIndex(a.Constraints),
            Constraints = constraints.ToArray(),
            Attributes = attributes.ToArray()
        };
    }

    #region Databases

    /// <summary>
    /// A database is represented on the Sybase side as a ProcedureDefinition2 whose Block holds the
    /// database name. ToOmniCreateDatabase reads the name back from the same slot.
    /// </summary>
    internal ProcedureDefinition2[] ToTsqlCreateDatabase(Parser.Omni.Ast.CreateDatabase a)
    {
        var database = new ProcedureDefinition2(a.TextRange);
        database.Block = ToInternalFullName(a.Name);
        return [database];
    }

    internal Parser.Omni.Ast.CreateDatabase ToOmniCreateDatabase(ProcedureDefinition2 a)
    {
        return new Parser.Omni.Ast.CreateDatabase(a.TextRange)
        {
            Name = ToOmniFullName(a.Block)
        };
    }

    #endregion Databases

    #region Indexes

    /// <summary>
    /// Builds an Omni index from an ExecuteStatement2. The Target is the table, and each When
    /// clause's first operand is a column. The type is always Standard and no index name is set.
    /// </summary>
    internal Parser.Omni.Ast.CreateIndex ToOmniCreateIndex(ExecuteStatement2 a)
    {
        return new Parser.Omni.Ast.CreateIndex(a.TextRange)
        {
            Type = Parser.Omni.IndexType.Standard,
            OnTable = ToOmniFullName(a.Target),
            OnColumns = a.WhenClauses.Select(ToDescendableColumn).ToArray()
        };
    }

    /// <summary>
    /// Converts an Omni CREATE INDEX into a single Sybase index node. LowBoundary holds the index
    /// name and HighBoundary holds the table. ToOmniCreateIndexStatement reads both back from these
    /// slots.
    /// </summary>
    internal IndexDefinition3[] ToTsqlCreateIndex(Parser.Omni.Ast.CreateIndex a)
    {
        IndexDefinition3 idx = new(a.TextRange);
        idx.LowBoundary = NodeExtensions.ToIdentifier(ToTsqlIdentifier(a.Name));
        idx.SetIndexType(a.Type switch
        {
            Parser.Omni.IndexType.Unknown => Parser.TSQL.Base.IndexType.Unknown,
            Parser.Omni.IndexType.Standard => Parser.TSQL.Base.IndexType.Standard,
            Parser.Omni.IndexType.Unique => Parser.TSQL.Base.IndexType.Unique,
            Parser.Omni.IndexType.FullText => Parser.TSQL.Base.IndexType.Standard,
            Parser.Omni.IndexType.Spatial => Parser.TSQL.Base.IndexType.Spatial,
            Parser.Omni.IndexType.Xml => Parser.TSQL.Base.IndexType.Xml,
            _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(a.Type)
        });
        idx.HighBoundary = ToInternalFullName(a.OnTable);

        idx.KeyColumns.AddRange(a.OnColumns.Select(ToBaseSortItem));

        return [idx];
    }

    /// <summary>
    /// Converts an Omni CREATE TABLE into one Sybase table node: each column becomes a
    /// ColumnDefinition item (ToTsqlColumnDefinition) and each PRIMARY KEY or UNIQUE constraint a
    /// Constraint item holding a ProcedureStatement, the shapes ToOmniCreateTable reads back.
    /// Index items are left out, as the warehouse transformer leaves them; other table constraints
    /// have no Sybase translation here and throw.
    /// </summary>
    internal CreateTableStatement4[] ToTsqlCreateTable(Parser.Omni.Ast.CreateTable a)
    {
        var table = new CreateTableStatement4(a.TextRange) { Name = ToInternalFullName(a.Name) };
        table.SetIsTemporary(a.TableCreationFlags?.IsTemporary ?? false);
        foreach (var item in a.Items)
        {
            if (item.Type == Parser.Omni.CreateTableItemType.Column)
            {
                table.Columns.Add(ToTsqlColumnDefinition(item.Column));
                continue;
            }
            if (item.Type == Parser.Omni.CreateTableItemType.Index)
                continue;
            var constraint = item.TableConstraint;
            if (item.Type != Parser.Omni.CreateTableItemType.TableConstraint
                || constraint.Type is not (Parser.Omni.TableConstraintType.PrimaryKey or Parser.Omni.TableConstraintType.Unique))
                throw new TranspilationNotImplementedException($"CREATE TABLE item {item.Type}");
            var key = new ProcedureStatement(constraint.TextRange)
            {
                Expression = constraint.Name is null ? null : NodeExtensions.ToIdentifier(ToTsqlIdentifier(constraint.Name))
            };
            key.SetConstraintType(constraint.Type == Parser.Omni.TableConstraintType.PrimaryKey
                ? Parser.TSQL.Base.TableConstraintType.PrimaryKey
                : Parser.TSQL.Base.TableConstraintType.UniqueKey);
            key.Columns.AddRange(constraint.KeyColumns.Select(ToBaseSortItem));
            var wrapped = new TableColumnDefinition(constraint.TextRange) { Options = key };
            wrapped.SetItemType(Parser.TSQL.Base.TableItemType.Constraint);
            table.Columns.Add(wrapped);
        }
        return [table];
    }

    /// <summary>
    /// Converts a Sybase index node back to Omni. The name is read from LowBoundary and the table
    /// from HighBoundary. A partition-scheme expression, when present, becomes the WHERE filter.
    /// </summary>
    internal Parser.Omni.Ast.CreateIndex ToOmniCreateIndexStatement(IndexDefinition3 a)
    {
        Parser.Omni.Ast.CreateIndex result = new(a.TextRange)
        {
            Name = ToOmniFullName(a.LowBoundary).Obj,
            Type = a.GetIndexType() switch
            {
                Parser.TSQL.Base.IndexType.Unknown => Parser.Omni.IndexType.Unknown,
                Parser.TSQL.Base.IndexType.Standard => Parser.Omni.IndexType.Standard,
                Parser.TSQL.Base.IndexType.Unique => Parser.Omni.IndexType.Unique,
                Parser.TSQL.Base.IndexType.Spatial => Parser.Omni.IndexType.Spatial,
                Parser.TSQL.Base.IndexType.Xml => Parser.Omni.IndexType.Xml,
                _ => throw new ArgumentOutOfRangeException($"{a.GetIndexType()}")
            },
            OnTable = ToOmniFullName(a.HighBoundary),
            OnColumns = a.Filegroup is { } column
                ? [WrapAsDescendableExpression(column)]
                : a.KeyColumns.Select(ToOmniSortItem).ToArray(),
            WhereExpression = ToOmniExpression(a.PartitionSchemeRef?.Expression)
        };
        return result;
    }

    #endregion Indexes

    #region Tables

    internal Parser.Omni.Ast.CreateTable ToOmniCreateTable(CreateTableStatement4 a)
    {
        string name = a.Name.ObjectIdentifier.Name;

        bool variable = name.StartsWith("@");
        bool temporary = name.StartsWith("#");

        return new Parser.Omni.Ast.CreateTable(a.TextRange)
        {
            Type = Parser.Omni.CreateTableType.Standard,
            Name = ToOmniFullName(a.Name),
            Items = a.Columns.Select(ToOmniCreateTableItem).ToArray(),
            TableCreationFlags = new Parser.Omni.Ast.TableCreationFlags
            {
                Default = false,
                IfNotExists = false,
                IsUnlogged = false,
                IsTemporary = temporary,
                Locality = variable || temporary
                    ? Parser.Omni.LocalityType.Local
                    : Parser.Omni.LocalityType.Global
            },
        };
    }

    /// <summary>
    /// Dispatches one table item on its item type. A column reads its definition from DefaultValue,
    /// an index from Name, and a constraint from Options cast to ProcedureStatement. Any other type
    /// throws.
    /// </summary>
    internal Parser.Omni.Ast.CreateTableItem ToOmniCreateTableItem(TableColumnDefinition a)
    {
        return a.GetItemType() switch
        {
            Parser.TSQL.Base.TableItemType.ColumnDefinition => new Parser.Omni.Ast.CreateTableItem(a.TextRange)
            {
                Column = ToOmniColumnDefinition(a.DefaultValue),
                Type = Parser.Omni.CreateTableItemType.Column
            },
            Parser.TSQL.Base.TableItemType.Index => new Parser.Omni.Ast.CreateTableItem(a.TextRange)
            {
                TableIndex = ToOmniTableIndex(a.Name),
                Type = Parser.Omni.CreateTableItemType.Index
            },
            Parser.TSQL.Base.TableItemType.Constraint => new Parser.Omni.Ast.CreateTableItem(a.TextRange)
            {
                TableConstraint = ToOmniTableConstraint((ProcedureStatement)a.Options),
                Type = Parser.Omni.CreateTableItemType.TableConstraint
            },
            _ => throw new ArgumentOutOfRangeException(nameof(a.GetItemType), a.GetItemType(), null)
        };
    }

    #endregion Tables

    #region Types

    /// <summary>
    /// Emits a single Sybase type node that carries only the type name and its base data type.
    /// </summary>
    internal AlterColumnStatement[] ToTsqlCreateType(Parser.Omni.Ast.CreateType a)
    {
        return
        [
            new AlterColumnStatement(a.TextRange)
            {
                NameNode = ToInternalFullName(a.Name),
                Definition = ToBaseDataType(a.BaseType),
            }
        ];
    }

    /// <summary>
    /// Rebuilds an Omni CREATE TYPE from the node's kind. Table items are converted only for the
    /// Table kind; other kinds get an empty array. The base type and the NotNull flag are read for
    /// every kind.
    /// </summary>
    internal Parser.Omni.Ast.CreateType ToOmniCreateType(AlterColumnStatement a)
    {
        return new Parser.Omni.Ast.CreateType(a.TextRange)
        {
            Name = ToOmniFullName(a.NameNode),
            Type = a.GetTypeKind() switch
            {
                Parser.TSQL.Base.TypeType.BaseTypeDerivation => Parser.Omni.TypeType.BaseTypeDerivation,
                Parser.TSQL.Base.TypeType.ExternalClass => Parser.Omni.TypeType.ExternalClass,
                Parser.TSQL.Base.TypeType.Table => Parser.Omni.TypeType.Table,
                _ => throw new ArgumentOutOfRangeException(nameof(a.GetTypeKind), a.GetTypeKind(), null)
            },
            TableItems = a.GetTypeKind() == Parser.TSQL.Base.TypeType.Table ?
                a.Attributes.Select(ToOmniCreateTableItem).ToArray() :
                [],
            BaseType = ToOmniDataType(a.Definition),
            NotNull = a.GetNullable()
        };
    }

    #endregion Types

    #region Data types

    /// <summary>
    /// Converts an Omni data type into a DataTypeSpec. Table types carry column definitions, and
    /// XML types carry a schema collection plus the content and document flags. Every other type
    /// carries precision, an optional scale and a user type name.
    /// </summary>
    protected override DataTypeSpec ToBaseDataType(Parser.Omni.Ast.DataTypeDefinition a)
    {
        DataTypeSpec result = new DataTypeSpec(a.TextRange);
        result.SetDataType(ConvertDataType(a.Type));

        switch (a.Type)
        {
            case OmniType.Table:
                result.Columns.AddRange(a.TableColumns.Select(ToTsqlColumnDefinition));
                break;

            case OmniType.Xml:
                result.SecondName = ToInternalFullName(a.XmlSchemaCollection);
                result.SetFlagTwo(a.XmlIsContent);
                result.SetFlagOne(a.XmlIsDocument);
                break;

            default:
                result.FirstChild = ToTsqlIntegerLiteral(a.Precision);
                // Scale must be either null or an integer literal. Any other expression throws,
                // because the Sybase node stores only an integer literal there.
                if (a.Scale is Parser.Omni.Ast.IntegerLiteral lit)
                {
                    result.SecondChild = ToTsqlIntegerLiteral(lit);
                }
                else if (a.Scale != null)
                {
                    throw new Exception("Scale is supposed to be an integer literal.");
                }
                result.FirstName = ToInternalFullName(a.UserTypeName);
                break;
        }

        return result;
    }

    /// <summary>
    /// Accepts only DataTypeSpec references; any other reference type makes the cast throw
    /// InvalidCastException. A null reference yields null.
    /// </summary>
    protected override Parser.Omni.Ast.DataTypeDefinition ToOmniDataType(DataTypeReference a)
    {
        return ToOmniDataTypeSpec((DataTypeSpec)a);
    }

    /// <summary>
    /// Converts a DataTypeSpec into an Omni data type and returns null for null input; callers rely
    /// on that null to apply their own fallback. Table, XML and user-defined types copy their extra
    /// parts, and the rest are filled in by FillOmniDataType.
    /// </summary>
    private Parser.Omni.Ast.DataTypeDefinition ToOmniDataTypeSpec(DataTypeSpec a)
    {
        if (a == null)
        {
            return null;
        }

        Parser.Omni.Ast.DataTypeDefinition result = new Parser.Omni.Ast.DataTypeDefinition(a.TextRange)
        {
            Type = ToOmniType(a.GetDataType())
        };

        switch (a.GetDataType())
        {
            case Parser.TSQL.Base.DataType.Table:
                // Only column items of a table type are converted. Index and constraint items
                // inside the table type are skipped.
                result.TableColumns = a.Columns
                    .Where(x => x.GetItemType() == Parser.TSQL.Base.TableItemType.ColumnDefinition)
                    .Select(x => x.DefaultValue)
                    .Select(ToOmniColumnDefinition)
                    .ToArray();
                break;

            case Parser.TSQL.Base.DataType.Xml:
                // The flag pairing mirrors ToBaseDataType: flag two holds "content" and flag one
                // holds "document".
                result.XmlIsContent = a.GetFlagTwo();
                result.XmlIsDocument = a.GetFlagOne();
                result.XmlSchemaCollection = ToOmniFullName(a.SecondName);
                break;

            case Parser.TSQL.Base.DataType.UserDefined:
                result.UserTypeName = ToOmniFullName(a.FirstName);
                break;

            default:
                FillOmniDataType(a, result);
                break;
        }

        return result;
    }

    #endregion Data types

    #region Table

    /// <summary>
    /// Wraps an Omni column definition as a table item of the ColumnDefinition kind. The column
    /// itself, with its nullability, constraints, identity and default, is stored in DefaultValue,
    /// which is where ToOmniCreateTableItem reads it from.
    /// </summary>
    internal TableColumnDefinition ToTsqlColumnDefinition(Parser.Omni.Ast.ColumnDefinition a)
    {
        var result = new TableColumnDefinition(a.TextRange);
        result.SetItemType(Parser.TSQL.Base.TableItemType.ColumnDefinition);
        result.DefaultValue = WithColumnConstraints(ToBaseColumnDefinition(a), a, ToTsqlColumnConstraint, static range => new ColumnDefinition2(range));
        return result;
    }

    #endregion Table

    #region Expressions

    /// <summary>
    /// Intercepts approximate-percentile functions so they become aggregate calls with WITHIN
    /// GROUP. Every other expression goes to the base conversion.
    /// </summary>
    internal override Parser.Omni.Ast.Expression ToOmniExpression(SqlExpression a)
    {
        return a switch
        {
            ApproxPercentileFunction fn => ConvertSetFunction(fn),
            _ => base.ToOmniExpression(a)
        };
    }

    #endregion Expressions

    public override Parser.Omni.Ast.Statement ConvertStatement2(Parser.TSQL.Base.Ast.Statement a)
    {
        return TranslateStatementNode(a);
    }

    /// <summary>
    /// Sybase-to-Omni entry point. Errors other than NotImplementedException and
    /// TranspilationException are rethrown as a general Exception whose message includes the
    /// converter's type name and the original stack trace, with the original kept as the inner
    /// exception.
    /// </summary>
    public Parser.Omni.Ast.Statement TranslateStatementNode(Parser.TSQL.Base.Ast.Statement a)
    {
        try
        {
            return a switch
            {
                AlterColumnStatement s => ToOmniCreateType(s),
                IndexDefinition3 s => ToOmniCreateIndexStatement(s),
                CreateTableStatement4 s => ToOmniCreateTable(s),
                ProcedureDefinition2 s => ToOmniCreateDatabase(s),
                ExecuteStatement2 s => ToOmniCreateIndex(s),
                _ => base.ConvertStatement2(a)
            };
        }
        catch (Exception e) when (e is not NotImplementedException and not TranspilationException)
        {
            throw new Exception($"Error while converting {GetType().Name}: {e.Message}\n{e.StackTrace}", e);
        }
    }

    /// <summary>
    /// Omni-to-Sybase entry point. One Omni statement can yield several Sybase statements, hence
    /// the array. Failures are wrapped the same way, except that the message names the Omni node.
    /// </summary>
    public Parser.TSQL.Base.Ast.Statement[] TranslateOmniStatement(Parser.Omni.Ast.Statement a)
    {
        try
        {
            return a switch
            {
                Parser.Omni.Ast.CreateIndex s => ToTsqlCreateIndex(s),
                Parser.Omni.Ast.CreateTable s => ToTsqlCreateTable(s),
                Parser.Omni.Ast.CreateType s => ToTsqlCreateType(s),
                Parser.Omni.Ast.CreateDatabase s => ToTsqlCreateDatabase(s),
                _ => base.ConvertStatement(a)
            };
        }
        catch (Exception e) when (e is not NotImplementedException and not TranspilationException)
        {
            throw new Exception($"Error while converting {a.NodeName}: {e.Message}\n{e.StackTrace}", e);
        }
    }

    /// <summary>
    /// Converts a Sybase table constraint. Key constraints copy their sort columns, foreign keys
    /// are built from the ForeignKeyConstraint in Arguments, and checks read their expression from
    /// Name.Operand. Any other kind throws.
    /// </summary>
    internal Parser.Omni.Ast.TableConstraint ToOmniTableConstraint(ProcedureStatement a)
    {
        Parser.Omni.Ast.TableConstraint result = new(a.TextRange)
        {
            Name = ToOmniFullName(a.Expression)?.Obj,
            Type = ToOmniTableConstraintType(a.GetConstraintType()),
        };

        ForeignKeyConstraint foreignKey = a.Arguments;

        switch (a.GetConstraintType())
        {
            case Parser.TSQL.Base.TableConstraintType.PrimaryKey:
            case Parser.TSQL.Base.TableConstraintType.UniqueKey:
                result.KeyColumns = a.Columns
                    .Select(ToOmniSortItem)
                    .ToArray();
                break;

            case Parser.TSQL.Base.TableConstraintType.ForeignKey:
                result.ForeignKey = new Parser.Omni.Ast.ForeignKey(foreignKey.TextRange)
                {
                    NotForReplication = foreignKey.IsNotForReplication(),
                    Columns = foreignKey.Columns
                        .Select(ToOmniIdentifier)
                        .ToArray(),
                    References = new Parser.Omni.Ast.ReferencesClause(foreignKey.TextRange)
                    {
                        ReferencedTable = ToOmniFullName(foreignKey.ReferencedTable),
                        ReferencedColumns = foreignKey.ReferencedColumns
                            .Select(ToOmniIdentifier)
                            .ToArray(),
                        DeleteAction = new Parser.Omni.Ast.ForeignKeyAction(TextRange.Empty)
                        {
                            Type = ToOmniReferentialActionType(foreignKey.GetDeleteAction())
                        },
                        UpdateAction = new Parser.Omni.Ast.ForeignKeyAction(TextRange.Empty)
                        {
                            Type = ToOmniReferentialActionType(foreignKey.GetUpdateAction())
                        }
                    },
                };
                break;
            case Parser.TSQL.Base.TableConstraintType.Check:
                result.CheckExpression = ToOmniExpression(a.Name.Operand);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }

        return result;
    }

    /// <summary>
    /// Maps table constraint kinds one to one, with UniqueKey becoming Unique. Unknown values throw
    /// ArgumentOutOfRangeException.
    /// </summary>
    private Parser.Omni.TableConstraintType ToOmniTableConstraintType(Parser.TSQL.Base.TableConstraintType a)
    {
        return a switch
        {
            Parser.TSQL.Base.TableConstraintType.Check => Parser.Omni.TableConstraintType.Check,
            Parser.TSQL.Base.TableConstraintType.ForeignKey => Parser.Omni.TableConstraintType.ForeignKey,
            Parser.TSQL.Base.TableConstraintType.PrimaryKey => Parser.Omni.TableConstraintType.PrimaryKey,
            Parser.TSQL.Base.TableConstraintType.UniqueKey => Parser.Omni.TableConstraintType.Unique,

            _ => throw new ArgumentOutOfRangeException(nameof(a), a, null)
        };
    }

    /// <summary>
    /// Casts the option to ColumnDefinition2. Any other ColumnConstraintNode subtype throws
    /// InvalidCastException.
    /// </summary>
    private Parser.Omni.Ast.ColumnConstraint ToOmniConstraintNode(ColumnConstraintNode a)
    {
        return ToOmniColumnConstraint((ColumnDefinition2)a);
    }

    /// <summary>
    /// Uses only the range's first operand as the index column; the second operand is not read.
    /// </summary>
    private Parser.Omni.Ast.DescendableExpression ToDescendableColumn(RangeExpressionNode a)
    {
        return WrapAsDescendableExpression(a.FirstOperand);
    }
}
