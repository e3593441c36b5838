/*
 * Converts ALTER statement nodes between the Omni syntax tree and the T-SQL node types, and maps
 * Omni column types onto T-SQL data types. Each Convert* method goes from Omni to T-SQL. It
 * returns an array, which is empty when the input is null, so callers can append the result to a
 * statement list without branching. Each matching ToOmni* method goes back and reads the same
 * T-SQL slots that the Convert* method wrote, so a round trip restores the original values. Both
 * directions rely on the class's identifier, full-name, parameter, expression and statement
 * converters.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using DataType = Parser.TSQL.Base.DataType;
using OmniType = Parser.Base.OmniType;
using Omni = Parser.Omni;

internal partial class AstConverter
{
    /// <summary>
    /// Static and stateless, so it can be called without a converter instance. The first block maps
    /// types of the same name one to one. The rest fold types from other engines into the closest
    /// T-SQL type: OmniType.Serial becomes Int, Blob becomes VarBinaryMax and TimeStampTz becomes
    /// DateTimeOffset. None gives DataType.Invalid rather than an exception, and any enum value not
    /// listed throws TranspilationNotImplementedException.
    /// </summary>
    internal static DataType ConvertDataType(OmniType CsAst) =>
        CsAst switch
        {
            OmniType.BigInt => DataType.BigInt,
            OmniType.Binary => DataType.Binary,
            OmniType.Bit => DataType.Bit,
            OmniType.Char => DataType.Char,
            OmniType.Cursor => DataType.Cursor,
            OmniType.Date => DataType.Date,
            OmniType.DateTime => DataType.DateTime,
            OmniType.DateTime2 => DataType.DateTime2,
            OmniType.DateTimeOffset => DataType.DateTimeOffset,
            OmniType.Decimal => DataType.Decimal,
            OmniType.Float => DataType.Float,
            OmniType.Geography => DataType.Geography,
            OmniType.Geometry => DataType.Geometry,
            OmniType.HierarchyId => DataType.HierarchyId,
            OmniType.Image => DataType.Image,
            OmniType.Int => DataType.Int,
            OmniType.Money => DataType.Money,
            OmniType.NChar => DataType.NChar,
            OmniType.NText => DataType.NText,
            OmniType.Numeric => DataType.Numeric,
            OmniType.NVarchar => DataType.NVarchar,
            OmniType.NVarcharMax => DataType.NVarcharMax,
            OmniType.RowVersion => DataType.RowVersion,
            OmniType.SmallDateTime => DataType.SmallDateTime,
            OmniType.SmallInt => DataType.SmallInt,
            OmniType.SmallMoney => DataType.SmallMoney,
            OmniType.SqlVariant => DataType.SqlVariant,
            OmniType.Table => DataType.Table,
            OmniType.Text => DataType.Text,
            OmniType.Time => DataType.Time,
            OmniType.TimeStampRowId => DataType.TimeStampRowId,
            OmniType.TinyInt => DataType.TinyInt,
            OmniType.UniqueIdentifier => DataType.UniqueIdentifier,
            OmniType.UserDefinedType => DataType.UserDefined,
            OmniType.VarBinary => DataType.VarBinary,
            OmniType.VarBinaryMax => DataType.VarBinaryMax,
            OmniType.Varchar => DataType.Varchar,
            OmniType.VarcharMax => DataType.VarcharMax,
            OmniType.Xml => DataType.Xml,
            OmniType.ClobOracle => DataType.VarcharMax,
            OmniType.NClobOracle => DataType.NVarcharMax,
            OmniType.Blob => DataType.VarBinaryMax,
            OmniType.LongBlob => DataType.VarBinaryMax,
            OmniType.LongOracle => DataType.VarcharMax,
            OmniType.LongRawOracle => DataType.VarBinaryMax,
            OmniType.LongText => DataType.VarcharMax,
            OmniType.MediumBlob => DataType.VarBinaryMax,
            OmniType.MediumText => DataType.VarcharMax,
            OmniType.BFileOracle => DataType.VarBinaryMax,
            OmniType.BinaryDoubleOracle => DataType.Float,
            OmniType.BinaryFloatOracle => DataType.Real,
            OmniType.Bool => DataType.Bit,
            OmniType.Json => DataType.VarcharMax,
            OmniType.JsonB => DataType.VarcharMax,
            OmniType.Bytea => DataType.VarBinaryMax,
            OmniType.MediumInt => DataType.Int,
            OmniType.TinyBlob => DataType.VarBinary,
            OmniType.TinyText => DataType.Varchar,
            OmniType.Year => DataType.SmallInt,
            OmniType.Enum => DataType.Varchar,
            OmniType.Set => DataType.Varchar,
            OmniType.Serial => DataType.Int,
            OmniType.BigSerial => DataType.BigInt,
            OmniType.SmallSerial => DataType.SmallInt,
            OmniType.Double => DataType.Float,
            OmniType.Guid => DataType.UniqueIdentifier,
            OmniType.None => DataType.Invalid,
            OmniType.TimeStamp => DataType.DateTime2,
            OmniType.TimeStampTz => DataType.DateTimeOffset,
            OmniType.TimeTz => DataType.Time,
            OmniType.Interval => DataType.Varchar,
            OmniType.RawOracle => DataType.VarBinary,
            OmniType.RowidOracle => DataType.Varchar,
            OmniType.URowidOracle => DataType.Varchar,
            OmniType.SysRefCursor => DataType.Cursor,
            OmniType.XmlTypeOracle => DataType.Xml,
            OmniType.UriTypeOracle => DataType.Varchar,
            _ => throw new Parser.Base.TranspilationNotImplementedException($"Unknown CS AST element type {CsAst}!")
        };

    internal CreateFunctionStatement2[] ConvertAlterFunction(Omni.Ast.AlterFunction TsqlAst)
    {
        throw new Parser.Base.TranspilationNotImplementedException("AlterFunction transpilation not implemented!");
    }

    /// <summary>
    /// Builds an Omni CREATE FUNCTION from a T-SQL function node, first rejecting any option that
    /// the Omni side cannot express.
    /// </summary>
    internal Omni.Ast.CreateFunction ToOmniCreateFunction(CreateFunctionStatement2 Ast)
    {
        // Every item in ReturnColumns is checked before anything is built, so one unsupported
        // option aborts the whole conversion with no partial result. Option kinds not listed in
        // the switch pass silently.
        foreach (FunctionOptionsNode itOpt in Ast.ReturnColumns)
        {
            switch (itOpt.GetOption())
            {
                case Parser.TSQL.Base.FunctionOptionType.Encryption:
                    throw new Parser.Base.TranspilationNotImplementedException("Encryption option for functions not supported!");
                case Parser.TSQL.Base.FunctionOptionType.SchemaBinding:
                    throw new Parser.Base.TranspilationNotImplementedException("SchemaBinding option for functions not supported!");
                case Parser.TSQL.Base.FunctionOptionType.InlineOff:
                case Parser.TSQL.Base.FunctionOptionType.InlineOn:
                    throw new Parser.Base.TranspilationNotImplementedException("Inlining function options are not supported!");
                case Parser.TSQL.Base.FunctionOptionType.ExecuteAs:
                    throw new Parser.Base.TranspilationNotImplementedException("ExecuteAs function option not supported!");
                case Parser.TSQL.Base.FunctionOptionType.NativeCompilation:
                    throw new Parser.Base.TranspilationNotImplementedException("NativeCompilation function option not supported!");
            }
        }

        // The body is BodyOptions when it is non-null and Scope2 otherwise, always wrapped as a
        // single statement. A return type of Table selects TableValued and any other type selects
        // ScalarFunction. CanReplace is always set to true.
        return new Omni.Ast.CreateFunction(Ast.TextRange)
        {
            Name = this.ToOmniFullName(Ast.ReturnType),
            ReturnVariable = this.ToOmniIdentifier(Ast.Owner),
            Parameters =
                Ast.Parameters.Select(this.ToOmniParameter).ToArray(),
            BodyStatements = new Omni.Ast.Statement[] { this.ConvertStatement2((Parser.TSQL.Base.Ast.Statement)Ast.BodyOptions ?? Ast.Scope2) },
            ReturnType = this.ToOmniDataType(Ast.ReturnDataType),
            Type = Ast.ReturnDataType.GetDataType() == DataType.Table ? Omni.CreateFunctionType.ReturnsTable : Omni.CreateFunctionType.ReturnsType,
            CanReplace = true
        };
    }

    /// <summary>
    /// Yields at most one T-SQL statement. Null input gives an empty array.
    /// </summary>
    internal AlterIndexStatement[] ConvertAlterIndex(Omni.Ast.AlterIndex? TsqlAst)
    {
        if (TsqlAst == null)
        {
            return Array.Empty<AlterIndexStatement>();
        }
        else
        {
            // Name is written to TableName and OnObject to IndexName. ToOmniAlterIndex reads them
            // back from the same slots.
            var Result = new AlterIndexStatement(TsqlAst.TextRange)
            {
                TableName = this.ToTsqlIdentifier(TsqlAst.Name),
                IndexName = this.ToInternalFullName(TsqlAst.OnObject)
            };
            // Any action not listed becomes AlterIndexType.Invalid rather than throwing, so the
            // statement is still emitted.
            Result.SetAlterIndexType(TsqlAst.Action switch
            {
                Omni.AlterIndexAction.Rebuild => AlterIndexType.RebuildPartition,
                Omni.AlterIndexAction.Disable => AlterIndexType.Disable,
                Omni.AlterIndexAction.Reorganize => AlterIndexType.Reorganize,
                _ => AlterIndexType.Invalid
            });

            return new[] { Result };
        }
    }

    internal Omni.Ast.AlterIndex ToOmniAlterIndex(AlterIndexStatement Ast)
    {
        // Every T-SQL type outside the three known ones, Invalid included, falls back to Rebuild.
        // For example, Omni Reorganize goes to T-SQL Reorganize and back to Reorganize, but an
        // Invalid index type comes back as Rebuild.
        var indexAction = Ast.GetAlterIndexType() switch
        {
            AlterIndexType.Reorganize => Omni.AlterIndexAction.Reorganize,
            AlterIndexType.Disable => Omni.AlterIndexAction.Disable,
            AlterIndexType.RebuildPartition => Omni.AlterIndexAction.Rebuild,
            _ => Omni.AlterIndexAction.Rebuild,
        };

        // TableName may be null, and then Name stays null. IndexName is always converted.
        return new Omni.Ast.AlterIndex(Ast.TextRange)
        {
            Name = Ast.TableName == null
                ? null
                : ToOmniIdentifier(Ast.TableName),
            OnObject = ToOmniFullName(Ast.IndexName),
            Action = indexAction,
        };
    }

    /// <summary>
    /// Header carries the procedure name, Clauses the parameters and Statements the body. Null
    /// input gives an empty array.
    /// </summary>
    internal CompoundStatement8[] ConvertAlterProcedure(Omni.Ast.AlterProcedure? TsqlAst)
    {
        if (TsqlAst == null)
        {
            return Array.Empty<CompoundStatement8>();
        }

        var Result = new CompoundStatement8(TsqlAst.TextRange)
        {
            Header = this.ToInternalFullName(TsqlAst.Name),
        };

        // A null parameter list or body leaves the matching collection empty instead of failing.
        if (TsqlAst.Parameters != null)
        {
            foreach (var itParam in TsqlAst.Parameters)
            {
                Result.Clauses.Add(this.ToTsqlParameter(itParam));
            }
        }

        if (TsqlAst.BodyStatements != null)
        {
            foreach (var itStmt in TsqlAst.BodyStatements)
            {
                // One Omni statement can transpile into several T-SQL statements. They are
                // flattened into Statements in order, so the body can end up with more entries
                // than the source.
                foreach (var ClonedStmt in TranspileStatements(itStmt))
                {
                    Result.Statements.Add(ClonedStmt);
                }
            }
        }

        return new[] { Result };
    }

    /// <summary>
    /// Parameters and statements are mapped one for one. A body that expanded on the way in
    /// therefore comes back with the expanded count, not the original one.
    /// </summary>
    internal Omni.Ast.AlterProcedure ToOmniAlterProcedure(CompoundStatement8 Ast)
    {
        return new Omni.Ast.AlterProcedure(Ast.TextRange)
        {
            Name = ToOmniFullName(Ast.Header),
            Parameters = Ast.Clauses.Select(ToOmniParameter).ToArray(),
            BodyStatements = Ast.Statements.Select(ConvertStatement2).ToArray()
        };
    }

    internal AlterRoleStatement[] ConvertAlterRole(Omni.Ast.AlterRole? TsqlAst)
    {
        if (TsqlAst == null)
        {
            return Array.Empty<AlterRoleStatement>();
        }
        else
        {
            // The role name is written to FirstPart, the added principal to SecondPart, the
            // dropped principal to ThirdPart and the new name to FourthPart. ToOmniAlterRole
            // relies on this order.
            return new[]
            {
                new AlterRoleStatement(TsqlAst.TextRange)
                {
                    FirstPart = this.ToTsqlIdentifier(TsqlAst.Name),
                    SecondPart = this.ToTsqlIdentifier(TsqlAst.AddPrincipal),
                    ThirdPart = this.ToTsqlIdentifier(TsqlAst.DropPrincipal),
                    FourthPart = this.ToTsqlIdentifier(TsqlAst.NewName)
                }
            };
        }
    }

    internal Omni.Ast.AlterRole ToOmniAlterRole(AlterRoleStatement Ast)
    {
        // Only FirstPart is always converted. Each of the other three parts stays null in the Omni
        // node when it is null here.
        return new Omni.Ast.AlterRole(Ast.TextRange)
        {
            Name = ToOmniIdentifier(Ast.FirstPart),
            AddPrincipal = Ast.SecondPart == null ? null : ToOmniIdentifier(Ast.SecondPart),
            DropPrincipal = Ast.ThirdPart == null ? null : ToOmniIdentifier(Ast.ThirdPart),
            NewName = Ast.FourthPart == null ? null : ToOmniIdentifier(Ast.FourthPart)
        };
    }

    internal SchemaTransferStatement[] ConvertAlterSchemaTransfer(Omni.Ast.AlterSchemaTransfer? TsqlAst)
    {
        if (TsqlAst == null)
        {
            return Array.Empty<SchemaTransferStatement>();
        }
        else
        {
            return new[]
            {
                new SchemaTransferStatement(TsqlAst.TextRange)
                {
                    // The destination schema is stored in SourceNode and the moved object's full
                    // name in TargetName. ToOmniAlterSchemaTransfer reads the same two slots.
                    SourceNode = this.ToTsqlIdentifier(TsqlAst.DestinationSchema),
                    TargetName = this.ToInternalFullName(TsqlAst.Source)
                }
            };
        }
    }

    internal Omni.Ast.AlterSchemaTransfer ToOmniAlterSchemaTransfer(SchemaTransferStatement Ast)
    {
        return new Omni.Ast.AlterSchemaTransfer(Ast.TextRange)
        {
            DestinationSchema = this.ToOmniIdentifier(Ast.SourceNode),
            Source = this.ToOmniFullName(Ast.TargetName)
        };
    }

    /// <summary>
    /// The sequence name goes into Table, and each option becomes an entry in Constraints. Null or
    /// empty options leave Constraints empty.
    /// </summary>
    internal ConstraintListStatement[] ConvertAlterSequence(Omni.Ast.AlterSequence? TsqlAst)
    {
        if (TsqlAst == null)
        {
            return Array.Empty<ConstraintListStatement>();
        }

        var Temp = new ConstraintListStatement(TsqlAst.TextRange)
        {
            Table = this.ToInternalFullName(TsqlAst.Name),
        };

        if (TsqlAst.Options != null && TsqlAst.Options.Length > 0)
        {
            foreach (var itOpt in TsqlAst.Options)
            {
                // ConvertSequenceOption returns null for a null item or an unknown option type,
                // and such entries are dropped, so Constraints may be shorter than Options.
                var ConvertedOpt = this.ConvertSequenceOption(itOpt);
                if (ConvertedOpt != null) { Temp.Constraints.Add(ConvertedOpt); }
            }
        }

        return new[] { Temp };
    }

    /// <summary>
    /// Turns one Omni sequence option into a SequenceOptions node whose kind records the option and
    /// whose value sits in a fixed property for that kind.
    /// </summary>
    private SequenceOptions? ConvertSequenceOption(Omni.Ast.SequenceOption Item)
    {
        if (Item == null)
        {
            return null;
        }

        var Outcome = new SequenceOptions(Item.TextRange);
        // The value expression is translated once, up front. Kinds without a value simply ignore
        // it.
        var NewValue = Item.Value == null ? null : this.TranslateExpression(Item.Value);

        // Each valued kind stores its expression in one specific property, which
        // ToOmniSequenceOption reads back for that kind. For example, START WITH 5 is stored in
        // Increment and is read from Increment as StartWith 5, so the two switches must be changed
        // together.
        switch (Item.Type)
        {
            case Omni.SequenceOptionType.Restart:
                {
                    Outcome.SetItemKind(SequenceItemType.Restart);
                    Outcome.CacheSize = NewValue;
                    break;
                }
            case Omni.SequenceOptionType.StartWith:
                {
                    Outcome.SetItemKind(SequenceItemType.StartWith);
                    Outcome.Increment = NewValue;
                    break;
                }
            case Omni.SequenceOptionType.IncrementBy:
                {
                    Outcome.SetItemKind(SequenceItemType.Increment);
                    Outcome.StartValue = NewValue;
                    break;
                }
            case Omni.SequenceOptionType.MinValue:
                {
                    Outcome.SetItemKind(SequenceItemType.MinValue);
                    Outcome.MaxValue = NewValue;
                    break;
                }
            case Omni.SequenceOptionType.MaxValue:
                {
                    Outcome.SetItemKind(SequenceItemType.MaxValue);
                    Outcome.MinValue = NewValue;
                    break;
                }
            case Omni.SequenceOptionType.NoMinValue:
                {
                    Outcome.SetItemKind(SequenceItemType.NoMinValue);
                    break;
                }
            case Omni.SequenceOptionType.NoMaxValue:
                {
                    Outcome.SetItemKind(SequenceItemType.NoMaxValue);
                    break;
                }
            case Omni.SequenceOptionType.Cache:
                {
                    Outcome.SetItemKind(SequenceItemType.Cache);
                    Outcome.CycleOption = NewValue;
                    break;
                }
            case Omni.SequenceOptionType.NoCache:
                {
                    Outcome.SetItemKind(SequenceItemType.NoCache);
                    break;
                }
            case Omni.SequenceOptionType.Cycle:
                {
                    Outcome.SetItemKind(SequenceItemType.Cycle);
                    break;
                }
            case Omni.SequenceOptionType.NoCycle:
                {
                    Outcome.SetItemKind(SequenceItemType.NoCycle);
                    break;
                }
            // Unknown option types return null, so the caller skips them instead of emitting an
            // empty node.
            default: return null;
        }

        return Outcome;
    }

    internal Omni.Ast.AlterSequence ToOmniAlterSequence(ConstraintListStatement Ast)
    {
        // Options that map to no Omni type come back as null and are filtered out here.
        return new Omni.Ast.AlterSequence(Ast.TextRange)
        {
            Name = this.ToOmniFullName(Ast.Table),
            Options = Ast.Constraints.Select(ToOmniSequenceOption).Where(b => b != null).ToArray(),
        };
    }

    /// <summary>
    /// The inverse of ConvertSequenceOption: each kind reads the same property its forward case
    /// wrote. Kinds without a value give a null Value, and unrecognised kinds give null.
    /// </summary>
    private Omni.Ast.SequenceOption? ToOmniSequenceOption(SequenceOptions Item)
    {
        (Omni.SequenceOptionType sequenceOptionType, SqlExpression? valueExpression) =
            Item.GetItemKind() switch
            {
                SequenceItemType.Restart => (Omni.SequenceOptionType.Restart, Item.CacheSize),
                SequenceItemType.StartWith => (Omni.SequenceOptionType.StartWith, Item.Increment),
                SequenceItemType.Increment => (Omni.SequenceOptionType.IncrementBy, Item.StartValue),
                SequenceItemType.MinValue => (Omni.SequenceOptionType.MinValue, Item.MaxValue),
                SequenceItemType.MaxValue => (Omni.SequenceOptionType.MaxValue, Item.MinValue),
                SequenceItemType.NoMinValue => (Omni.SequenceOptionType.NoMinValue, null),
                SequenceItemType.NoMaxValue => (Omni.SequenceOptionType.NoMaxValue, null),
                SequenceItemType.Cache => (Omni.SequenceOptionType.Cache, Item.CycleOption),
                SequenceItemType.NoCache => (Omni.SequenceOptionType.NoCache, null),
                SequenceItemType.Cycle => (Omni.SequenceOptionType.Cycle, null),
                SequenceItemType.NoCycle => (Omni.SequenceOptionType.NoCycle, null),
                _ => (Omni.SequenceOptionType.Invalid, null)
            };

        // Invalid marks a kind with no Omni equivalent, so the option is dropped rather than
        // emitted.
        if (sequenceOptionType == Omni.SequenceOptionType.Invalid)
        {
            return null;
        }
        else
        {
            return new Omni.Ast.SequenceOption(Item.TextRange)
            {
                Type = sequenceOptionType,
                Value = valueExpression == null ? null : ToOmniExpression(valueExpression)
            };
        }
    }

    /// <summary>
    /// Virtual, so a derived converter can supply its own nullability constraint node. This version
    /// returns a node with its range, its constraint type and the NOT NULL flag, which goes through
    /// SetClustered as the T-SQL parsers store it for ALTER COLUMN.
    /// </summary>
    protected virtual ColumnConstraintNode TransformNullability(TextRange textRange, bool notNull)
    {
        var Constraint = new ColumnConstraint3(textRange);
        Constraint.SetConstraintType(ColumnConstraintType.Nullability);
        Constraint.SetClustered(notNull);
        return Constraint;
    }
}
