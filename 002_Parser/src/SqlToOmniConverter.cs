/*
 * Translates schema statements between the SQL Server syntax tree (TSQL) and the neutral Omni tree
 * in both directions. ToOmniStatement and ToTsqlStatements are the entry points: they pick a
 * per-statement converter by node type and pass anything else to the base AstConverter. Each
 * statement converter walks its children through paired To…/ToOmni… helpers for columns,
 * constraints, data types and table items, so a change to one direction usually needs the matching
 * change in the other. Several TSQL node properties hold values their names do not suggest: an
 * index name sits in KeyLength and a constraint name in Expression. The helper pairs must agree on
 * these slots.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Omni.Ast;
using Omni = Parser.Omni;
using TSQL = Parser.TSQL;

/// <inheritdoc />
internal sealed class SqlToOmniConverter : AstConverter
{
    protected override bool AllowBareIdentifiers() => true;

    /// <summary>
    /// Stores the NOT NULL flag through SetClustered, which is the same slot ToTsqlColumnConstraint
    /// fills for nullability, so both paths give matching nodes.
    /// </summary>
    protected override ColumnConstraintNode TransformNullability(TextRange range, bool notNull)
    {
        ColumnConstraint3 ret = new (range);
        ret.SetConstraintType(TSQL.Base.ColumnConstraintType.Nullability);
        ret.SetClustered(notNull);
        return ret;
    }
    /// <summary>
    /// Maps a TSQL column constraint kind to its Omni counterpart; ForeignKey becomes Referential
    /// and UniqueKey becomes Unique, and any other value throws ArgumentOutOfRangeException.
    /// </summary>
    private Omni.ColumnConstraintType       ToOmniColumnConstraintType(TSQL.Base.ColumnConstraintType a) => a switch
    {
        TSQL.Base.ColumnConstraintType.PrimaryKey   => Omni.ColumnConstraintType.PrimaryKey,
        TSQL.Base.ColumnConstraintType.ForeignKey   => Omni.ColumnConstraintType.Referential,
        TSQL.Base.ColumnConstraintType.Check        => Omni.ColumnConstraintType.Check,
        TSQL.Base.ColumnConstraintType.Default      => Omni.ColumnConstraintType.Default,
        TSQL.Base.ColumnConstraintType.Nullability  => Omni.ColumnConstraintType.Nullability,
        TSQL.Base.ColumnConstraintType.UniqueKey    => Omni.ColumnConstraintType.Unique,
        _                                           => throw new ArgumentOutOfRangeException(nameof(a), a, null)
    };
    /// <summary>
    /// Builds an Omni aggregate from an approximate-percentile node, naming it by the CONT or DISC
    /// built-in and keeping the single operand as its only expression.
    /// </summary>
    internal SetFunctionExpression          ToOmniSetFunction(ApproxPercentileNode a)
    {
        // Any percentile kind other than CONT or DISC throws, so adding a new kind to the parser
        // needs a new arm here.
        string name = a.GetPercentileFunctionType() switch
        {
            TSQL.SqlServer.ApproxPercentileFunctionType.ApproxPercentileCont => "APPROX_PERCENTILE_CONT",
            TSQL.SqlServer.ApproxPercentileFunctionType.ApproxPercentileDisc => "APPROX_PERCENTILE_DISC",
            _                                                                => throw new ArgumentOutOfRangeException(nameof(a), a.GetPercentileFunctionType(), null)
        };
        // A missing operand is reported as a TranspilationException, which the statement entry
        // points let through without wrapping.
        Expression operand = ToOmniExpression(a.Operand) ?? throw new TranspilationException("Missing operand for approximate percentile function");
        SetFunctionExpression ret = new (a.TextRange)
        {
            Name        = Identifier.Build(name),
            Type        = Omni.SetFunctionExpressionType.AggregateOrAnalytic,
            Expressions = [operand]
        };
        // The WITHIN GROUP clause is attached only when the node's Option yields an ORDER BY;
        // otherwise WithinGroup stays null.
        OrderByClause? orderBy = ToOmniOrderByClause(a.Option);
        ret.WithinGroup = orderBy == null ? null : new WithinGroupClause(TextRange.Empty)
        {
            OrderBy     = orderBy
        };
        return ret;
    }
    /// <summary>
    /// Builds a TSQL column constraint from an Omni one; for every kind except nullability, the
    /// constraint name goes into Expression as a full name, or null when unnamed.
    /// </summary>
    internal ColumnConstraint3              ToTsqlColumnConstraint(ColumnConstraint a)
    {
        ColumnConstraint3 ret = new (a.TextRange);
        switch (a.Type)
        {
            // A nullability constraint carries the NOT NULL flag via SetClustered, plus any
            // columns, file group and clustering kind present on the Omni node.
            case Omni.ColumnConstraintType.Nullability:
                ret.SetConstraintType(TSQL.Base.ColumnConstraintType.Nullability);
                ret.SetClustered(a.NotNull);
                ret.Expression = a.Name != null ? ToInternalFullName(a.Name.AsFullName()) : null;
                ret.ColumnEntries.AddRange(a.Columns.Select(ToBaseSortItem));
                ret.FileGroup = ToTsqlIdentifier(a.FileGroup);
                ret.SetKeyClusteredType(ToBaseKeyClusteredType(a.KeyClustered));
                break;
            case Omni.ColumnConstraintType.Unique:
                ret.Expression = a.Name != null ? ToInternalFullName(a.Name.AsFullName()) : null;
                ret.SetConstraintType(TSQL.Base.ColumnConstraintType.UniqueKey);
                break;
            case Omni.ColumnConstraintType.PrimaryKey:
                ret.SetConstraintType(TSQL.Base.ColumnConstraintType.PrimaryKey);
                // Index options and key columns are copied only when their arrays have at least
                // one element; a null or empty array leaves the TSQL lists empty.
                if (a.IndexOptions is {Length: > 0}) ret.ConstraintColumns.AddRange(a.IndexOptions.Select(ToTsqlIndexOption));
                ret.SetKeyClusteredType(ToBaseKeyClusteredType(a.KeyClustered));
                ret.Expression = a.Name != null ? ToInternalFullName(a.Name.AsFullName()) : null;
                if (a.Columns is {Length: > 0}) ret.ColumnEntries.AddRange(a.Columns.Select(ToBaseSortItem));
                ret.FileGroup = ToTsqlIdentifier(a.FileGroup);
                break;
            case Omni.ColumnConstraintType.Referential:
                ret.Expression = a.Name != null ? ToInternalFullName(a.Name.AsFullName()) : null;
                ret.SetConstraintType(TSQL.Base.ColumnConstraintType.ForeignKey);
                // A column-level reference names one referenced column, or none. A missing delete or
                // update action becomes NoAction, and NotForReplication is always false.
                ForeignKeyConstraint references = new (a.References.TextRange)
                {
                    ReferencedTable = ToInternalFullName(a.References.ReferencedTable)
                };
                references.SetNotForReplication(false);
                references.SetDeleteAction(a.References.DeleteAction is {} del ? ToTsqlForeignKeyAction(del.Type) : TSQL.Base.ForeignKeyAction.NoAction);
                references.SetUpdateAction(a.References.UpdateAction is {} upd ? ToTsqlForeignKeyAction(upd.Type) : TSQL.Base.ForeignKeyAction.NoAction);
                ret.CheckExpression = references;
                if (a.References.ReferencedColumn != null)
                {
                    SimpleName referencedColumn = new (a.References.ReferencedColumn.TextRange);
                    referencedColumn.Name = a.References.ReferencedColumn.Name;
                    ret.CheckExpression.ReferencedColumns.Add(referencedColumn);
                }
                break;
            // The check expression is wrapped in a FlaggedChildNode with its flag cleared and
            // stored in ConstraintName, which ToOmniColumnConstraint reads back.
            case Omni.ColumnConstraintType.Check:
                ret.Expression = a.Name != null ? ToInternalFullName(a.Name.AsFullName()) : null;
                ret.SetConstraintType(TSQL.Base.ColumnConstraintType.Check);
                FlaggedChildNode check = new (a.CheckExpression.TextRange)
                {
                    Operand             = TranslateExpression(a.CheckExpression)
                };
                check.SetFlagged(false);
                ret.ConstraintName = check;
                break;
            // A default given as a constraint (as Teradata gives it) becomes a Default option, as
            // a Default attribute does in WithColumnConstraints.
            case Omni.ColumnConstraintType.Default:
                ret.Expression = a.Name != null ? ToInternalFullName(a.Name.AsFullName()) : null;
                ret.SetConstraintType(TSQL.Base.ColumnConstraintType.Default);
                ret.Reference = new (a.TextRange){Option = TranslateExpression(a.Default)};
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
        return ret;
    }
    /// <summary>
    /// Reverses ToTsqlColumnConstraint; only primary key, unique, foreign key and check kinds are
    /// handled, so Default and Nullability constraints reach the default arm and throw.
    /// </summary>
    internal ColumnConstraint              ToOmniColumnConstraint(ColumnConstraint3 a)
    {
        ColumnConstraint ret = new (a.TextRange)
        {
            Name                = ToOmniFullName(a.Expression)?.Obj,
            Type                = ToOmniColumnConstraintType(a.GetConstraintType())
        };
        // The constraint name is set first from Expression; each arm then fills only the fields
        // its kind uses.
        switch (a.GetConstraintType())
        {
            case TSQL.Base.ColumnConstraintType.PrimaryKey: case TSQL.Base.ColumnConstraintType.UniqueKey:
                ret.Columns = a.ColumnEntries.Select(ToOmniSortItem).ToArray();
                break;
            case TSQL.Base.ColumnConstraintType.ForeignKey:
                // Only the first referenced column is kept (none when REFERENCES names no column).
                // An action equal to the enum's default value becomes a null action rather than an
                // explicit one.
                ForeignKeyConstraint fk = a.CheckExpression;
                ret.Columns = a.ColumnEntries.Select(ToOmniSortItem).ToArray();
                ret.References = new ColumnReferencesClause(fk.TextRange)
                {
                    ReferencedTable     = ToOmniFullName(fk.ReferencedTable),
                    ReferencedColumn    = ToOmniIdentifier(fk.ReferencedColumns.FirstOrDefault()),
                    DeleteAction        = fk.GetDeleteAction() == default ? null : new ForeignKeyAction(fk.TextRange){Type = ToOmniReferentialActionType(fk.GetDeleteAction())},
                    UpdateAction        = fk.GetUpdateAction() == default ? null : new ForeignKeyAction(fk.TextRange){Type = ToOmniReferentialActionType(fk.GetUpdateAction())}
                };
                break;
            case TSQL.Base.ColumnConstraintType.Check:
                // The check body is read from ConstraintName.Operand, the slot
                // ToTsqlColumnConstraint writes it to.
                ret.CheckExpression = ToOmniExpression(a.ConstraintName.Operand);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
        return ret;
    }
    /// <summary>
    ///     Convert between the types
    /// </summary>
    /// <param name="a">The value to translate</param>
    protected override ColumnDefinition              ToOmniColumnDefinition(ColumnDefinitionNode2 a)
    {
        // Default options are filtered out here because ToOmniColumnConstraint throws on them;
        // they become a Default attribute below instead.
        List<ColumnConstraint> constraints = a.Options.Where(static b => b.GetConstraintType() != TSQL.Base.ColumnConstraintType.Default).Select(b => ToOmniColumnConstraint((ColumnConstraint3)b)).ToList();
        List<ColumnAttribute> attributes = new ();
        // The column's own NULL or NOT NULL marker is added as an extra Nullability constraint
        // after the option constraints; an unspecified nullability adds nothing.
        if (a.GetNullability() is TSQL.Base.NullabilityType.NotNull or TSQL.Base.NullabilityType.Null)
            constraints.Add(new ColumnConstraint(a.TextRange)
            {
                Type                = Omni.ColumnConstraintType.Nullability,
                NotNull             = a.GetNullability() == TSQL.Base.NullabilityType.NotNull
            });
        // Only the first Default option is used; its Reference.Option holds the default
        // expression.
        NotForReplicationClause? defaultDescription = a.Options.FirstOrDefault(static b => b.GetConstraintType() == TSQL.Base.ColumnConstraintType.Default)?.Reference;
        if (defaultDescription is not null)
            attributes.Add(new ColumnAttribute(defaultDescription.TextRange)
            {
                DefaultExpression   = ToOmniExpression(defaultDescription.Option),
                Type = Omni.ColumnAttributeType.Default
            });
        // A non-null Extra holds the identity seed and increment and becomes an Identity
        // attribute.
        if (a.Extra is not null) attributes.Add(new ColumnAttribute(a.Extra.TextRange){Identity = ToOmniIdentityFunction(a.Extra), Type = Omni.ColumnAttributeType.Identity});
        // A column whose data type converts to null falls back to Int. For example, a column
        // parsed without a type specifier comes out as an Int column.
        return new (a.TextRange)
        {
            Name                = ToOmniIdentifier(a.Name),
            DataType            = ToOmniDataTypeDefinition((DataTypeSpecifier)a.DataType) ?? new (TextRange.Empty){Type = OmniType.Int},
            ComputedExpression  = ToOmniExpression(a.Collation),
            Index               = ToOmniColumnIndex(a.Constraints),
            Constraints         = constraints.ToArray(),
            Attributes          = attributes.ToArray()
        };
    }
    /// <summary>
    /// Reverses ToOmniColumnDefinition2: Nullability constraints set the column's nullability flag
    /// rather than adding an option, and Default attributes become Default options again.
    /// </summary>
    internal ColumnDefinitionNode2         ToTsqlColumnDefinition(ColumnDefinition a) => WithColumnConstraints(
        new(a.TextRange) {Name=ToTsqlIdentifier(a.Name), DataType=ToBaseDataType(a.DataType), Collation=TranslateExpression(a.ComputedExpression)},
        a, ToTsqlColumnConstraint, static range => new ColumnConstraint3(range));
    /// <summary>
    /// A database creation becomes a single ExecuteStatement whose Source is the database name;
    /// ToOmniCreateDatabase reads the name back from Source.
    /// </summary>
    internal ExecuteStatement[]             ToTsqlCreateDatabase(CreateDatabase a) => new []{new ExecuteStatement(a.TextRange)
    {
        Source=ToInternalFullName(a.Name)
    }};
    internal CreateDatabase                ToOmniCreateDatabase(ExecuteStatement a) => new (a.TextRange)
    {
        Name    = ToOmniFullName(a.Source)
    };
    /// <summary>
    /// Each WHEN clause's first operand becomes one indexed column on the target table. The result
    /// is always a Standard index with no name.
    /// </summary>
    internal CreateIndex                   ToOmniIndexStatement(ExecuteStatement2 a) => new (a.TextRange)
    {
        Type        = Omni.IndexType.Standard,
        OnTable     = ToOmniFullName(a.Target),
        OnColumns   = a.WhenClauses.Select(b => WrapAsDescendableExpression(b.FirstOperand)).ToArray()
    };
    /// <summary>
    /// The index name is stored in KeyLength and the table name in FillFactor; ToOmniCreateIndex
    /// reads them from the same slots.
    /// </summary>
    internal CreateIndexStatement4[]        ToTsqlCreateIndex(CreateIndex a)
    {
        CreateIndexStatement4 ret = new (a.TextRange)
        {
            KeyLength           = NodeExtensions.ToIdentifier(ToTsqlIdentifier(a.Name))
        };
        // FullText, Bitmap, MultiValue and any unlisted kind, which have no kind of their own
        // here, map to Standard.
        ret.SetIndexKind(a.Type switch
        {
            Omni.IndexType.Unknown       => TSQL.Base.IndexType.Unknown,
            Omni.IndexType.Standard      => TSQL.Base.IndexType.Standard,
            Omni.IndexType.Unique        => TSQL.Base.IndexType.Unique,
            Omni.IndexType.FullText      => TSQL.Base.IndexType.Standard,
            Omni.IndexType.Spatial       => TSQL.Base.IndexType.Spatial,
            Omni.IndexType.Xml           => TSQL.Base.IndexType.Xml,
            Omni.IndexType.Bitmap        => TSQL.Base.IndexType.Standard,
            Omni.IndexType.MultiValue    => TSQL.Base.IndexType.Standard,
            _                            => TSQL.Base.IndexType.Standard
        });
        ret.FillFactor = ToInternalFullName(a.OnTable);
        ret.KeyColumns.AddRange(a.OnColumns.Select(ToBaseSortItem));
        return new[]{ret};
    }
    /// <summary>
    /// Converts a TSQL index back; index kinds outside the five mapped values throw
    /// ArgumentOutOfRangeException.
    /// </summary>
    internal CreateIndex                   ToOmniCreateIndex(CreateIndexStatement4 a)
    {
        // An include clause, when present, replaces the key columns entirely and becomes the
        // single indexed expression.
        var ret = new CreateIndex(a.TextRange)
        {
            Name    = ToOmniFullName(a.KeyLength).Obj,
            Type    = a.GetIndexKind() switch
            {
                TSQL.Base.IndexType.Unknown     => Omni.IndexType.Unknown,
                TSQL.Base.IndexType.Standard    => Omni.IndexType.Standard,
                TSQL.Base.IndexType.Unique      => Omni.IndexType.Unique,
                TSQL.Base.IndexType.Spatial     => Omni.IndexType.Spatial,
                TSQL.Base.IndexType.Xml         => Omni.IndexType.Xml,
                _                               => throw new ArgumentOutOfRangeException($"Unhandled index type: {a.GetIndexKind()}")
            },
            OnTable                 = ToOmniFullName(a.FillFactor),
            OnColumns               = a.IncludeClause is {} include ? [WrapAsDescendableExpression(include)] : a.KeyColumns.Select(ToOmniSortItem).ToArray(),
            WhereExpression         = ToOmniExpression(a.Options?.Expression)
        };
        return ret;
    }
    /// <summary>
    /// Emits one CREATE TABLE node; each Omni item is converted by ToTsqlTableItem in source order.
    /// </summary>
    internal CreateTableStatement7[]        ToTsqlCreateTable(CreateTable a)
    {
        var ret = new CreateTableStatement7(a.TextRange)
        {   
            TableName           = ToInternalFullName(a.Name)
        };
        // The IF NOT EXISTS flag is passed through SetPersisted and defaults to false when the
        // creation flags are null.
        ret.SetPersisted(a.TableCreationFlags?.IfNotExists ?? false);
        ret.TableItems.AddRange(a.Items.Select(ToTsqlTableItem));
        return [ret];
    }
    internal CreateTable                   ToOmniCreateTable(CreateTableStatement7 a)
    {
        // Locality comes from the table name's prefix. A name starting with the global prefix
        // string is Global; otherwise one starting with the local prefix string is Local and marks
        // IsTemporary; anything else is Default.
        string tableName = a.TableName.ObjectIdentifier.Name;
        bool isGlobalTemporary = tableName.StartsWith("##");
        bool isTemporary = tableName.StartsWith("#");
        // The Omni table is always Standard with IfNotExists false. Items of kind
        // PeriodForSystemTime are dropped before conversion.
        return new CreateTable(a.TextRange)
        {
            Type        = Omni.CreateTableType.Standard,
            Name        = ToOmniFullName(a.TableName),
            Items       = a.TableItems.Where(static b => b.GetItemType() is not TSQL.Base.TableItemType.PeriodForSystemTime).Select(ToOmniTableItem).ToArray(),
            TableCreationFlags = new ()
            {
                Default         = false,
                IfNotExists     = false,
                IsUnlogged      = false,
                IsTemporary     = isTemporary,
                Locality        = isGlobalTemporary ? Omni.LocalityType.Global : isTemporary ? Omni.LocalityType.Local : Omni.LocalityType.Default
            }
        };
    }
    /// <summary>
    /// Each item kind has its own slot: a column goes in DefaultValue, a table constraint in
    /// Options and an index in Name. ToOmniTableItem reads from the same slots.
    /// </summary>
    internal ColumnDefinitionNode4         ToTsqlTableItem(CreateTableItem a)
    {
        ColumnDefinitionNode4 ret = new (a.TextRange);
        switch (a.Type)
        {
            case Omni.CreateTableItemType.Column:
                ret.SetItemType(TSQL.Base.TableItemType.ColumnDefinition);
                ret.DefaultValue = ToTsqlColumnDefinition(a.Column);
                break;
            case Omni.CreateTableItemType.TableConstraint:
                ret.SetItemType(TSQL.Base.TableItemType.Constraint);
                ret.Options = ToTsqlTableConstraint(a.TableConstraint);
                break;
            case Omni.CreateTableItemType.Index:
                ret.SetItemType(TSQL.Base.TableItemType.Index);
                ret.Name = ToBaseTableIndex(a.TableIndex);
                break;
            default:
                throw new ArgumentOutOfRangeException(nameof(a), a.Type, null);
        }
        return ret;
    }
    /// <summary>
    /// Reads each item from the slot ToTsqlTableItem used; a constraint's Options is cast to
    /// OptionedNode, and other item kinds throw.
    /// </summary>
    internal CreateTableItem               ToOmniTableItem(ColumnDefinitionNode4 a) => a.GetItemType() switch
    {
        TSQL.Base.TableItemType.ColumnDefinition    => new CreateTableItem(a.TextRange){Column = ToOmniColumnDefinition(a.DefaultValue), Type = Omni.CreateTableItemType.Column},
        TSQL.Base.TableItemType.Index               => new CreateTableItem(a.TextRange){TableIndex = ToOmniTableIndex(a.Name), Type = Omni.CreateTableItemType.Index},
        TSQL.Base.TableItemType.Constraint          => new CreateTableItem(a.TextRange){TableConstraint = ToOmniTableConstraint((OptionedNode)a.Options), Type = Omni.CreateTableItemType.TableConstraint},
        _                                           => throw new ArgumentOutOfRangeException(nameof(a), a.GetItemType(), null)
    };
    /// <summary>
    /// Only base-type derivations can be emitted; the base type goes into Parameters.
    /// </summary>
    internal CreateTypeNode[]              ToTsqlCreateType(CreateType a)
    {
        // An Omni type without a base type, such as a table type, stops here with
        // TranspilationNotImplementedException.
        if (a.BaseType == null) throw new TranspilationNotImplementedException("Types without a base type are not supported", null);
        return new [] {new CreateTypeNode(a.TextRange)
        {
            Name                = ToInternalFullName(a.Name),
            Parameters          = ToBaseDataType(a.BaseType)
        }};
    }

    /// <summary>
    /// Table members are converted only for table types, and other kinds get an empty array.
    /// NotNull is taken from GetNullable as it stands.
    /// </summary>
    internal CreateType                    ToOmniCreateType(CreateTypeNode a)
    {
        return new CreateType(a.TextRange)
        {
            Name        = ToOmniFullName(a.Name),
            Type        = a.GetTypeKind() switch
            {
                TSQL.Base.TypeType.BaseTypeDerivation     => Omni.TypeType.BaseTypeDerivation,
                TSQL.Base.TypeType.ExternalClass          => Omni.TypeType.ExternalClass,
                TSQL.Base.TypeType.Table                  => Omni.TypeType.Table,
                _                                         => throw new ArgumentOutOfRangeException(nameof(a), a.GetTypeKind(), null)
            },
            TableItems  = a.GetTypeKind() == TSQL.Base.TypeType.Table ? a.Members.Select(ToOmniTableItem).ToArray() : [],
            BaseType    = ToOmniDataType(a.Parameters),
            NotNull     = a.GetNullable()
        };
    }

    /// <summary>
    /// Builds a TSQL type specifier; the Omni type is converted first, then the arguments are
    /// placed by kind.
    /// </summary>
    protected override DataTypeSpecifier      ToBaseDataType(DataTypeDefinition a)
    {
        DataTypeSpecifier ret = new (a.TextRange);
        ret.SetDataType(ConvertDataType(a.Type));
        switch (a.Type)
        {
            // Table types list their columns as ColumnDefinition items in Arguments.
            case OmniType.Table:
                ret.Arguments.AddRange(a.TableColumns.Select(ToTsqlTableColumnItem));
                break;
            // For XML, the schema collection goes in Scale, the CONTENT flag in IsCollated and the
            // DOCUMENT flag in IsNullable; ToOmniDataTypeDefinition reads the same slots.
            case OmniType.Xml:
                ret.Scale = ToInternalFullName(a.XmlSchemaCollection);
                ret.SetIsCollated(a.XmlIsContent);
                ret.SetIsNullable(a.XmlIsDocument);
                break;
            // Precision goes in FirstChild and an integer scale in SecondChild. Any non-integer
            // scale throws, so only numeric literals are accepted, as in decimal(10, 2).
            default:
                ret.FirstChild = ToTsqlIntegerLiteral(a.Precision);
                if (a.Scale is IntegerLiteral num) ret.SecondChild = ToTsqlIntegerLiteral(num);
                else if (a.Scale != null) throw new Exception($"Unhandled {nameof(DataTypeDefinition)} scale type");
                ret.TypeName = ToInternalFullName(a.UserTypeName);
                break;
        }
        return ret;
    }
    protected override DataTypeDefinition? ToOmniDataType(DataTypeReference a) => ToOmniDataTypeDefinition((DataTypeSpecifier) a);
    /// <summary>
    /// Reverses ToTsqlDataType and returns null for a null specifier; ToOmniColumnDefinition2
    /// relies on that null to fall back to Int.
    /// </summary>
    private DataTypeDefinition?            ToOmniDataTypeDefinition(DataTypeSpecifier? a)
    {
        if (a is null) return null;
        DataTypeDefinition ret = new (a.TextRange){Type = ToOmniType(a.GetDataType())};
        switch (a.GetDataType())
        {
            // Only arguments of kind ColumnDefinition become table columns; other table items are
            // skipped.
            case TSQL.Base.DataType.Table:
                ret.TableColumns = a.Arguments.Where(static b => b.GetItemType() is TSQL.Base.TableItemType.ColumnDefinition).Select(static b => b.DefaultValue).Select(ToOmniColumnDefinition).ToArray();
                break;
            case TSQL.Base.DataType.Xml:
                ret.XmlIsContent       = a.GetIsCollated();
                ret.XmlIsDocument      = a.GetIsNullable();
                ret.XmlSchemaCollection= ToOmniFullName(a.Scale);
                break;
            // User-defined types carry only their type name; precision and scale are filled for
            // other kinds through FillOmniDataType.
            case TSQL.Base.DataType.UserDefined:
                ret.UserTypeName = ToOmniFullName(a.TypeName);
                break;
            default:
                FillOmniDataType(a, ret);
                break;
        }
        return ret;
    }
    /// <summary>
    /// Wraps one column as a ColumnDefinition table item so it can sit in a table type's Arguments
    /// list.
    /// </summary>
    internal ColumnDefinitionNode4         ToTsqlTableColumnItem(ColumnDefinition a)
    {
        ColumnDefinitionNode4 ret = new (a.TextRange);
        ret.SetItemType(TSQL.Base.TableItemType.ColumnDefinition);
        ret.DefaultValue = ToTsqlColumnDefinition(a);
        return ret;
    }
    /// <summary>
    /// Intercepts approximate-percentile nodes before the base converter sees them; every other
    /// expression goes to the base implementation.
    /// </summary>
    internal override Expression?           ToOmniExpression(SqlExpression a) => a switch
    {
        ApproxPercentileNode api => ToOmniSetFunction(api),
        _                        => base.ToOmniExpression(a)
    };
    /// <summary>
    /// Converts through the base and then passes the result through ApplyFunctionAlias before
    /// returning it.
    /// </summary>
    internal override QueryOptionsNode      ToInternalStandardFunction(StandardFunctionExpression a)
    {
        QueryOptionsNode ret = base.ToInternalStandardFunction(a);
        ApplyFunctionAlias(ret);
        return ret;
    }

    /// <summary>
    /// A package specification yields no TSQL statements.
    /// </summary>
    internal TSQL.Base.Ast.Statement[]     ToTsqlCreatePackage(CreatePackage a) => [];
    /// <summary>
    /// Expands a package body into separate TSQL procedures and functions, each named under the
    /// package.
    /// </summary>
    internal TSQL.Base.Ast.Statement[]     ToTsqlCreatePackageBody(CreatePackageBody a)
    {
        // A null package, a missing body source or an empty package name gives an empty result
        // rather than an error.
        if (a?.PackageBodySource is not {} pb) return [];
        string? packageName = pb.PackageName?.Obj?.Name;
        if (string.IsNullOrEmpty(packageName)) return [];
        List<TSQL.Base.Ast.Statement> ret = new ();
        foreach (var item in pb.DeclareSection?.Items ?? [])
        {
            // Only procedure and function definitions produce statements; other declare-section
            // items map to null and are skipped. A function with no return type gets
            // OmniType.Invalid.
            Statement? sta = item switch
            {
                ProcedureDefinition prod => new CreateProcedure(prod.TextRange) {Name = PackageToArg(packageName, prod.Name), Parameters = prod.ParameterDeclarations, BodyStatements   = prod.BodyStatements},
                FunctionDefinition  fund => new CreateFunction(fund.TextRange)
                {
                    Name                = PackageToArg(packageName, fund.Name),
                    // A package function returns its ReturnDataType (FunctionDefinition.Type is the
                    // creation form, OR REPLACE and the like, which CreateFunction does not carry).
                    Type                = Parser.Omni.CreateFunctionType.ReturnsType,
                    ReturnType          = new DataTypeDefinition(fund.ReturnDataType?.TextRange ?? TextRange.Empty){Type = fund.ReturnDataType?.Type ?? OmniType.Invalid, UserTypeName = fund.ReturnDataType?.Name, SuffixCast = fund.ReturnDataType?.CastType},
                    Parameters          = fund.ParameterDeclarations,
                    BodyStatements      = fund.BodyStatements
                },
                _                       => null
            };
            // Each synthesized statement goes back through ToTsqlStatements. A failure there is
            // wrapped once by the inner call and then again by the outer call.
            if (sta is not null) ret.AddRange(ToTsqlStatements(sta));
        }
    
        return ret.ToArray();
    }
    
    /// <summary>
    /// Builds a two-part name with the package as parent. For package "pkg" and member "calc", the
    /// result is pkg.calc; a null member gives an empty name and empty ranges.
    /// </summary>
    static FullName PackageToArg(string packageName, Identifier? item) => new (item?.TextRange ?? TextRange.Empty)
    {
        Parent  = new (TextRange.Empty)
        {
            Name = packageName
        },
        Obj     = new (item?.TextRange ?? TextRange.Empty)
        {
            Name = item?.Name ?? ""
        }
    };

    /// <summary>
    /// Routes the base class's entry point through ToOmniStatement. The fallback arm there calls
    /// base.ConvertStatement2 directly, so the call does not loop back here.
    /// </summary>
    public override Statement ConvertStatement2(TSQL.Base.Ast.Statement a) => ToOmniStatement(a);
    /// <summary>
    /// Converts the supported statement types; all other statement types are left to the base converter.
    /// </summary>
    /// <param name="a">The statement to convert</param>
    /// <exception cref="Exception">Wraps every failure other than <see cref="NotImplementedException"/> and <see cref="TranspilationException"/></exception>
    /// <returns>The converted statement</returns>
    public Statement ToOmniStatement(TSQL.Base.Ast.Statement a)
    {
        // Exceptions other than NotImplementedException and TranspilationException, including
        // those from the base fallback, are rethrown wrapped with the converter name, message and
        // stack trace; the original is kept as InnerException.
        try
        {
            // Switch arms are tried in order, so the first type pattern a node matches decides its
            // converter.
            return a switch
            {
                CreateTypeNode          ucd => ToOmniCreateType(ucd),
                CreateIndexStatement4   ci  => ToOmniCreateIndex(ci),
                CreateTableStatement7   ct  => ToOmniCreateTable(ct),
                ExecuteStatement        cd  => ToOmniCreateDatabase(cd),
                ExecuteStatement2       ie  => ToOmniIndexStatement(ie),
                _                           => base.ConvertStatement2(a)
            };
        }
        catch (Exception err) when (err is not NotImplementedException and not TranspilationException)
        {
            throw new Exception($"Translation failed in {GetType().Name}:\n{err.Message}\n{err.StackTrace}", err);
        }
        
    }
    /// <summary>
    /// Omni-to-TSQL entry point; one Omni statement can expand to zero or more TSQL statements, as
    /// with packages.
    /// </summary>
    public TSQL.Base.Ast.Statement[] ToTsqlStatements(Statement a)
    {
        try
        {
            // Sequences are handled by ToTsqlCreateSequence, and unlisted statement types fall
            // through to base.ConvertStatement.
            return a switch
            {
                CreateIndex             ci => ToTsqlCreateIndex(ci),
                CreateTable             ct => ToTsqlCreateTable(ct),
                CreateType              cu => ToTsqlCreateType(cu),
                CreateDatabase          cd => ToTsqlCreateDatabase(cd),
                CreateSequence          cs => ToTsqlCreateSequence(cs),
                CreatePackage           cp => ToTsqlCreatePackage(cp),
                CreatePackageBody       cpb => ToTsqlCreatePackageBody(cpb),
                _                       => base.ConvertStatement(a)
            };
        }
        catch (Exception err) when (err is not NotImplementedException and not TranspilationException)
        {
            // The message names the failing Omni node by NodeName, and the original exception is
            // kept as InnerException.
            throw new Exception($"Failed to translate {a.NodeName}:\n{err.Message}\n{err.StackTrace}", err);
        }
    }
    /// <summary>
    /// Builds a table-level constraint; the name goes into Expression, like column constraints, and
    /// the kind is mapped before the per-kind fields are filled.
    /// </summary>
    internal OptionedNode                  ToTsqlTableConstraint(TableConstraint a)
    {
        OptionedNode ret = new (a.TextRange)
        {
            Expression          = a.Name != null ? ToInternalFullName(a.Name.AsFullName()) : null
        };
        ret.SetConstraintType(ToTsqlTableConstraintType(a.Type));
        switch (a.Type)
        {
            // Unique and primary key constraints keep only their ordered key columns.
            case Omni.TableConstraintType.Unique: case Omni.TableConstraintType.PrimaryKey:
                ret.Columns.AddRange(a.KeyColumns.Select(ToBaseSortItem));
                break;
            // The foreign key goes in SecondOption, keeping NotForReplication. A missing delete or
            // update action becomes NoAction.
            case Omni.TableConstraintType.ForeignKey:
                ForeignKey fk = a.ForeignKey;
                ForeignKeyConstraint fkc = new (fk.TextRange)
                {
                    ReferencedTable     = ToInternalFullName(fk.References.ReferencedTable)
                };
                fkc.SetNotForReplication(fk.NotForReplication);
                fkc.SetDeleteAction(fk.References.DeleteAction is {} del ? ToTsqlForeignKeyAction(del.Type) : TSQL.Base.ForeignKeyAction.NoAction);
                fkc.SetUpdateAction(fk.References.UpdateAction is {} upd ? ToTsqlForeignKeyAction(upd.Type) : TSQL.Base.ForeignKeyAction.NoAction);
                // Only identifiers that convert to SimpleName are kept, so the column lists can
                // come out shorter than the Omni ones.
                fkc.Columns.AddRange(fk.Columns.Select(b => ToTsqlIdentifier(b)).OfType<SimpleName>());
                fkc.ReferencedColumns.AddRange(fk.References.ReferencedColumns.Select(b => ToTsqlIdentifier(b)).OfType<SimpleName>());
                ret.SecondOption = fkc;
                break;
            // The check expression goes in FirstOption, which ToOmniTableConstraint reads back.
            case Omni.TableConstraintType.Check:
                ret.FirstOption = new FlaggedChildNode(a.CheckExpression.TextRange)
                {
                    Operand         = TranslateExpression(a.CheckExpression)
                };
                break;
            default:
                throw new ArgumentOutOfRangeException(nameof(a), a.Type, null);
        }
        return ret;
    }
    private TSQL.Base.TableConstraintType   ToTsqlTableConstraintType(Omni.TableConstraintType a) => a switch
    {
        Omni.TableConstraintType.Check       => TSQL.Base.TableConstraintType.Check,
        Omni.TableConstraintType.ForeignKey  => TSQL.Base.TableConstraintType.ForeignKey,
        Omni.TableConstraintType.PrimaryKey  => TSQL.Base.TableConstraintType.PrimaryKey,
        Omni.TableConstraintType.Unique      => TSQL.Base.TableConstraintType.UniqueKey,
        _                                    => throw new ArgumentOutOfRangeException(nameof(a), a, null)
    };
    /// <summary>
    /// Reverses ToTsqlTableConstraint; kinds outside the four mapped ones throw.
    /// </summary>
    internal TableConstraint                ToOmniTableConstraint(OptionedNode a) 
    {
        TableConstraint ret = new (a.TextRange)
        {
            Name                = ToOmniFullName(a.Expression)?.Obj,
            Type                = ToOmniTableConstraintType(a.GetConstraintType())
        };
        // SecondOption is read for every kind but used only in the foreign key arm.
        ForeignKeyConstraint fk = a.SecondOption;
        switch (a.GetConstraintType())
        {
            case TSQL.Base.TableConstraintType.PrimaryKey: case TSQL.Base.TableConstraintType.UniqueKey:
                ret.KeyColumns      = a.Columns.Select(ToOmniSortItem).ToArray();
                break;
            case TSQL.Base.TableConstraintType.ForeignKey:
                // Unlike the column-level path, both referential actions are always created here,
                // even when they hold the enum's default value.
                ret.ForeignKey = new ForeignKey(fk.TextRange)
                {
                    NotForReplication   = fk.IsNotForReplication(),
                    Columns             = fk.Columns.Select(ToOmniIdentifier).ToArray(),
                    References          = new ReferencesClause(fk.TextRange)
                    {
                        ReferencedTable     = ToOmniFullName(fk.ReferencedTable),
                        ReferencedColumns   = fk.ReferencedColumns.Select(ToOmniIdentifier).ToArray(),
                        DeleteAction        = new ForeignKeyAction(TextRange.Empty){Type = ToOmniReferentialActionType(fk.GetDeleteAction())},
                        UpdateAction        = new ForeignKeyAction(TextRange.Empty){Type = ToOmniReferentialActionType(fk.GetUpdateAction())}
                    }
                };
                break;
            case TSQL.Base.TableConstraintType.Check:
                ret.CheckExpression = ToOmniExpression(a.FirstOption.Operand);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
        return ret;
    }
    /// <summary>
    /// Inverse of ToTsqlTableConstraintType; UniqueKey maps to Unique, and any other value throws.
    /// </summary>
    private Omni.TableConstraintType        ToOmniTableConstraintType(TSQL.Base.TableConstraintType a) => a switch
    {
        TSQL.Base.TableConstraintType.Check         => Omni.TableConstraintType.Check,
        TSQL.Base.TableConstraintType.ForeignKey    => Omni.TableConstraintType.ForeignKey,
        TSQL.Base.TableConstraintType.PrimaryKey    => Omni.TableConstraintType.PrimaryKey,
        TSQL.Base.TableConstraintType.UniqueKey     => Omni.TableConstraintType.Unique,
        _                                           => throw new ArgumentOutOfRangeException(nameof(a), a, null)
    };
}
