/*
 * Binds the columns a query exposes and infers the data types of its expressions. Select-list
 * items become typed select-column contexts. FROM sources are resolved by their kind: named
 * tables, joins, subquery derived tables and table functions. When an alias is given, only the
 * sources that carry that name contribute columns. Type inference unwraps delegating wrappers and
 * recurses into operands, and merges the two sides of binary expressions with the ranking tables.
 * One lazily built, frozen master context is shared by every binder that is not given its own
 * context manager.
 */
using System;
using System.Collections.Generic;
using System.Collections.Frozen;
using System.Linq;
using System.Threading;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Omni;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

using TypeType = Parser.Omni.TypeType;
using TableJoinType = Parser.TSQL.Base.TableJoinType;
using DerivedTableType = Parser.TSQL.Base.DerivedTableType;
namespace Parser.TSQL.Sybase.Binding;

public partial class SybaseBinder : BaseBinder
{
    /// <summary>Collection point for semantic errors discovered.</summary>
    private readonly List<SemanticError> _errors = [];

    public SybaseBinder(SybaseContextManager context = null)
    {
        // Without a caller-supplied manager, a new one is built over the shared master context, so
        // built-in objects are not rebuilt for each binder.
        Context = context ?? new SybaseContextManager(SharedMasterContext);
        // Scope is read from Context, so it must be assigned after Context.
        Scope = Context.Scope;
    }

    /// <summary>Ranks numeric types by their implicit convertibility:
    /// TinyInt < SmallInt < (Int | SmallMoney) < Money < BigInt < Float < Decimal < Numeric
    /// </summary>
    private static readonly FrozenDictionary<OmniType, int> NumericConvertibility = new Dictionary<OmniType, int>
    {
        [OmniType.TinyInt] = 1,
        [OmniType.SmallInt] = 2,
        [OmniType.Int] = 3,
        [OmniType.SmallMoney] = 3,
        [OmniType.Money] = 4,
        [OmniType.BigInt] = 5,
        [OmniType.Float] = 6,
        [OmniType.Decimal] = 7,
        [OmniType.Numeric] = 8
    }.ToFrozenDictionary();
    
    /// <summary>Ranks string types by their implicit convertibility:
    /// Char < Varchar < Text < NChar < NVarchar < NText < VarcharMax < NVarcharMax
    /// </summary>
    private static readonly FrozenDictionary<OmniType, int> StringConvertibility = new Dictionary<OmniType, int>
    {
        [OmniType.Char] = 1,
        [OmniType.Varchar] = 2,
        [OmniType.Text] = 3,
        [OmniType.NChar] = 4,
        [OmniType.NVarchar] = 5,
        [OmniType.NText] = 6,
        [OmniType.VarcharMax] = 7,
        [OmniType.NVarcharMax] = 8
    }.ToFrozenDictionary();

    /// <summary>Build the builtin context objects only once per application per target server for fast build times.</summary>
    private static readonly Lazy<SybaseContextManager> sharedMasterContext = new(CreateMasterContext, LazyThreadSafetyMode.ExecutionAndPublication);
    /// <summary>
    /// The first access runs CreateMasterContext exactly once, even under concurrent callers,
    /// because the Lazy uses ExecutionAndPublication; later calls return the same instance.
    /// </summary>
    public static SybaseContextManager SharedMasterContext => sharedMasterContext.Value;

    private static SybaseContextManager CreateMasterContext()
    {
        SybaseContextManager sqlMasterContext = new(new SybaseSemanticSqlEngine(), Meta.IdentifierComparisonMode.AlwaysInsensitive);
        sqlMasterContext.SetDatabaseName("master");

        // Objects are added before Freeze is called, so the master content is complete when it
        // becomes shared.
        sqlMasterContext.AddObjects(BuildMasterContext());

        sqlMasterContext.Freeze();

        return sqlMasterContext;
    }

    /// <summary>
    /// MockSystemObjects is enumerated once, on first access, and copied into a collection, so
    /// later readers see a fixed snapshot.
    /// </summary>
    private static readonly Lazy<IReadOnlyCollection<ContextInfo>> BuiltInContexts = new(() => [.. BuiltInObjects.Populate()], LazyThreadSafetyMode.ExecutionAndPublication);

    private ContextInfo[] BuildQueryContexts(QueryExpressionNode a)
    {
        List<ContextInfo> infos = [];
        infos.AddRange(BuildSelectContexts(a.Body));
        return infos.ToArray();
    }

    /// <summary>
    /// Nested query bodies with no Query of their own are unwound through Inner4 until a level with
    /// a query specification is reached.
    /// </summary>
    private ContextInfo[] BuildSelectContexts(QueryExpression2 a)
    {
        if (a.Query == null)
        {
            return BuildSelectContexts(a.Inner4);
        }

        return BuildQuerySpecContexts(a.Query);
    }

    /// <summary>
    /// Produces one context per select item, in select-list order, so each column's position
    /// matches its item's position.
    /// </summary>
    private ContextInfo[] BuildQuerySpecContexts(QuerySpecification a)
    {
        // Passed by reference to AddMemberContext, so the unnamed-item counter carries over to the
        // following unnamed items instead of restarting at 1.
        ProcessingState state = new() { Members = [], Query = a, Binder = this, AnonymousCounter = 1 };
        List<ContextInfo> members = state.Members;

        foreach (AssignmentNode2 item in a.SelectClause.Nodes)
        {
            if (item.Target != null || item.DataType != null)
            {
                // An explicit target name wins; otherwise the literal value of the item's data
                // type node serves as the column name.
                string name = item.Target?.Name ?? item.DataType?.LiteralValue();
                MetaDataType type = GetMetaDataType(item.Value);

                // Items with no inferable type, or with a user-defined type, go through
                // AddMemberContext rather than getting a base-type column here.
                if (type == null || type.Type == OmniType.UserDefinedType)
                {
                    AddMemberContext(item, name, ref state);
                }
                else
                {
                    TypeContextInfo typeInfo = TypeContextInfo.BuildFromMetadataType(type, null, TypeType.BaseTypeDerivation);
                    MemberContextInfo info = new(SimpleName.Create(name).FullName2, ResolvedKind.Column, typeInfo, ContextType.Column, null, null);

                    // A resolved name is linked to its source info, so later lookups on this
                    // column can reach the original definition.
                    if (item.Value is INameNode nameNode && nameNode.IsResolved)
                    {
                        info.MakeReferenceTo(nameNode.Info);
                    }

                    members.Add(info);
                }
            }
            else
            {
                AddMemberContext(item, null, ref state);
            }
        }

        return members.ToArray();
    }

    /// <summary>
    /// A missing list yields an empty array. Otherwise each source's columns are appended in FROM
    /// order.
    /// </summary>
    private ContextInfo[] CollectFromTableSources(TableSourceList sources, string alias)
    {
        OwnedList<TableSourceNode> tableSources = sources?.TableSources;

        if (tableSources == null)
        {
            return [];
        }

        List<ContextInfo> infos = [];

        foreach (TableSourceNode source in tableSources)
        {
            infos.AddRange(ResolveTableSource(source, alias));
        }

        return infos.ToArray();
    }

    private IReadOnlyCollection<ContextInfo> ResolveTableSource(TableSourceNode source, string alias)
    {
        // Each source kind reads its own node property. Kinds not listed contribute no columns.
        return source.GetSourceType() switch
        {
            TableSourceType.TableNameAlias => ResolveNamedTable(source.TableReference, alias),
            TableSourceType.JoinedTable => ResolveJoinedTable(source.JoinedTable, alias),
            TableSourceType.ParenthesizedJoinedTable => ResolveJoinedTable(source.OperandTable, alias),
            TableSourceType.DerivedTable => ResolveDerivedTable(source.SampleClause, alias),
            TableSourceType.UserDefinedFunction => ResolveFunctionSource(source.PivotClause, alias),
            _ => []
        };
    }

    private IReadOnlyCollection<ContextInfo> ResolveFunctionSource(TripleOperandNode function, string alias)
    {
        FullyQualifiedNameNode name = function?.Target?.Name;

        if (name == null)
        {
            return [];
        }

        // With an alias filter, a function source whose own alias differs contributes nothing.
        if (alias.HasContent())
        {
            SimpleName tableAlias = function.First;

            if (tableAlias != null && !tableAlias.Name.EqualsSimple(alias))
            {
                return [];
            }
        }

        ContextInfo target = FindObjectByName(name);

        // Only a lookup result of context type Function supplies columns. Any other object with
        // the same name yields an empty result.
        if (target != null && target.Type == ContextType.Function)
        {
            return target.Items;
        }

        return [];
    }

    private IReadOnlyCollection<ContextInfo> ResolveDerivedTable(DerivedTableNode table, string alias)
    {
        // Only subquery derived tables have columns, taken from their query's select list. The
        // alias argument plays no part here.
        if (table.GetDerivedTableType() == DerivedTableType.Subquery)
        {
            return BuildQueryContexts(table.Part1);
        }

        return [];
    }

    private IReadOnlyCollection<ContextInfo> ResolveNamedTable(NamedObjectReference table, string alias)
    {
        // Same alias rule as for function sources: a source with a differing table alias
        // contributes nothing.
        if (alias.HasContent())
        {
            SimpleName tableAlias = table.Alias;

            if (tableAlias != null && !tableAlias.Name.EqualsSimple(alias))
            {
                return [];
            }
        }

        // The scope lookup is skipped only when an alias is set, the schema is absent or default,
        // and the object name equals the alias. For example, alias "orders" with table "orders"
        // goes straight to FindObjectByName.
        bool hasOtherSchema = table.Name.HasSchema() && table.Name.GetSchemaName4() != DefaultSchema;

        if (!alias.HasContent() || hasOtherSchema || !table.Name.GetObjectName4().EqualsSimple(alias))
        {
            ContextInfo scoped = Scope.Find(table.Name.FullName2);

            if (scoped != null)
            {
                // Each scoped column is replaced by its end reference when one exists, so callers
                // get the final definition rather than an intermediate link.
                return scoped.Items.Select(info => info.EndReference ?? info).ToArray();
            }
        }

        // Reached when scope has no entry, or when the scope lookup was skipped. An unknown object
        // yields an empty result.
        return FindObjectByName(table.Name)?.Items ?? [];
    }

    private IReadOnlyCollection<ContextInfo> ResolveJoinedTable(ContextMergeNode join, string alias)
    {
        List<ContextInfo> infos = [];
        TableJoinType joinType = join.Modifier.GetJoinType();

        // Only these five join kinds expose columns. Any other modifier makes the whole join
        // contribute nothing.
        if (joinType is TableJoinType.InnerJoin
            or TableJoinType.CrossJoin
            or TableJoinType.LeftOuterJoin
            or TableJoinType.FullOuterJoin
            or TableJoinType.RightOuterJoin)
        {
            // Left columns are added before right ones, so the combined order follows the written
            // join order.
            if (IsVisibleSource(join.Left, alias))
            {
                infos.AddRange(ResolveTableSource(join.Left, alias));
            }

            if (IsVisibleSource(join.Right, alias))
            {
                infos.AddRange(ResolveTableSource(join.Right, alias));
            }

            return infos;
        }

        return [];
    }

    /// <summary>
    /// Decides whether a join operand may contribute columns under the current alias filter.
    /// </summary>
    private static bool IsVisibleSource(TableSourceNode source, string alias)
    {
        if (source == null)
        {
            return false;
        }

        if (!alias.HasContent())
        {
            return true;
        }

        TableSourceType sourceType = source.GetSourceType();

        // Nested joins always pass, so that the alias filter is applied again inside them by
        // ResolveJoinedTable.
        if (sourceType is TableSourceType.JoinedTable or TableSourceType.ParenthesizedJoinedTable)
        {
            return true;
        }

        // Under an alias filter, sources without a table reference, such as derived tables, are
        // excluded.
        return source.TableReference?.IsNamed(alias) ?? false;
    }

    /// <summary>
    /// Chooses the result type of two merged operand types. When the types are equal, the right
    /// object is returned unchanged, without combining precision or scale.
    /// </summary>
    internal static MetaDataType MergeMetaDataTypes(MetaDataType lhs, MetaDataType rhs)
    {
        // Covers the case where both sides are null: rhs, which is null, is returned. Past this
        // check, lhs is non-null and its type differs from rhs.
        if (lhs?.Type == rhs?.Type || rhs?.Type == OmniType.SqlVariant || lhs?.Type is null or OmniType.Invalid)
        {
            // Implicit conversion could apply, don't fret if left or right does not overload a type cast operator.
            return rhs;
        }
        if (lhs.Type == OmniType.SqlVariant || rhs?.Type is null or OmniType.Invalid)
        {
            return lhs;
        }

        // Two types of the same bucket (numeric or string) resolve to the higher ranked one;
        // anything else keeps the left type.
        bool isLhsNumeric = NumericConvertibility.TryGetValue(lhs.Type, out int lhsNumericOrder);
        bool isRhsNumeric = NumericConvertibility.TryGetValue(rhs.Type, out int rhsNumericOrder);

        bool isLhsString = StringConvertibility.TryGetValue(lhs.Type, out int lhsStringOrder);
        bool isRhsString = StringConvertibility.TryGetValue(rhs.Type, out int rhsStringOrder);
        
        // Within the numeric bucket, the higher rank wins and ties go to the right side. For
        // example, SmallInt (rank 2) with Decimal (rank 7) gives Decimal, and Int with SmallMoney
        // (both rank 3) gives SmallMoney. Precision and scale come from MaxOfNullables over both
        // sides.
        if (isLhsNumeric && isRhsNumeric)
        {
            int? convPrec = MaxOfNullables(lhs.Precision, rhs.Precision);
            int? convScale = MaxOfNullables(lhs.Scale, rhs.Scale);

            return lhsNumericOrder <= rhsNumericOrder
                ? new MetaDataType(rhs.Type, convPrec, convScale)
                : new MetaDataType(lhs.Type, convPrec, convScale);
        }

        // Within the string bucket, the higher-ranked side is returned whole, with its own length
        // and no merging. For example, Char with NVarchar gives the NVarchar operand.
        if (isLhsString && isRhsString)
        {
            return lhsStringOrder <= rhsStringOrder
                ? rhs
                : lhs;
        }

        // Mixed buckets, such as numeric with string, keep the left type.
        return lhs;
    }

    /// <summary>
    /// Cases are tested in order, so a node that matches several patterns takes the first matching
    /// case. Operator nodes other than BinaryExpression2 use only their left operand's type.
    /// </summary>
    private static MetaDataType GetMetaDataType(SqlExpression expression)
    {
        if (expression == null)
        {
            return null;
        }

        SqlExpression unwrapped = UnwrapAliasChain(expression);

        switch (unwrapped)
        {
            case PredicateExpression predicate:
                return ConvertUserTypeToMetaData(predicate.Selector);
            case TypedPairNode typedPair:
                return ConvertUserTypeToMetaData(typedPair.Value);
            case BinaryTypedNode binaryTyped:
                return GetMetaDataType(binaryTyped.LeftTyped);
            case BinaryOperatorNode binaryOperator:
                return GetMetaDataType(binaryOperator.LeftOperand);
            case BinaryExpression2 binary:
                return MergeOperandTypes(binary);
            case ClauseListNode4 clauseList:
                // Only the first entry of OtherItems determines the type.
                return GetMetaDataType(clauseList.OtherItems[0]);
            case ExtendedStatement extended:
                return GetMetaDataType(extended.Right);
            // A resolved name whose construct is itself an expression takes the type of that
            // expression, recursively.
            case INameNode { IsResolved: true, Info.Construct: SqlExpression target }:
                return GetMetaDataType(target);
            case AliasedNode:
                return new MetaDataType(OmniType.Int);
            case QueryOptionsNode function:
            {
                string functionName = function.Name.GetObjectName4().ToUpperInvariant();

                // The comparison is ordinal and case-sensitive against the upper-cased function
                // name.
                bool Matches(params int[] ids) => ids.Any(id => functionName == StringResolver.GetString(id));

                if (Matches(-322445247, -322561641, -322439159, -322558392, -322447151, -322562328, -322560514,
                        -322560763, -322443856, -322560696, -322558353, -322439146, -322444977, -322443730,
                        -322567829, -322441949, -322440597, -322566353))
                {
                    // Functions in this group take the type of their first argument. An unlisted
                    // function name yields null, and AddMemberContext then handles the column.
                    return GetMetaDataType(function.Options[0].Operand);
                }

                if (Matches(-322561889))
                {
                    return GetMetaDataType(function.Options[1].Operand);
                }

                if (Matches(-322550968, -322443282, -322551000, -322550950))
                {
                    return new MetaDataType(OmniType.Varchar, 255);
                }

                if (Matches(-322444067, -322567707, -322438180, -322550983, -322567071, -322564569, -322546681,
                        -322564522, -322567698))
                {
                    return new MetaDataType(OmniType.Int);
                }

                if (Matches(-322439008, -322561564, -322564532, -322561787))
                {
                    return new MetaDataType(OmniType.DateTime2, 0);
                }

                if (Matches(-322444226))
                {
                    return new MetaDataType(OmniType.Varchar, 36);
                }

                return null;
            }
            default:
                return InferMetaDataType(expression);
        }
    }

    /// <summary>
    /// The cast throws InvalidCastException for references that are not DataTypeSpec. Precision and
    /// scale stay null when the first or second child is absent. The explicit decimal-to-int
    /// conversions truncate fractions and throw OverflowException when out of range.
    /// </summary>
    private static MetaDataType ConvertUserTypeToMetaData(DataTypeReference type)
    {
        DataTypeSpec spec = (DataTypeSpec)type;

        MetaDataType metaData = new()
        {
            Type = AstConverter.ToOmniType(spec.GetDataType()),
            UserDefinedName = spec.FirstName?.FullName2,
            Precision = (int?)spec.FirstChild?.AsDecimalValue(),
            Scale = (int?)spec.SecondChild?.AsDecimalValue()
        };

        return metaData;
    }

    /// <summary>
    /// Returns the info itself when it is a typed member, otherwise its end reference when that is
    /// a typed member, otherwise null.
    /// </summary>
    private static MemberContextInfo AsMemberContextInfo(ContextInfo info)
    {
        if (info is MemberContextInfo { TypeInfo: not null } member)
        {
            return member;
        }

        if (info.EndReference is MemberContextInfo { TypeInfo: not null } endMember)
        {
            return endMember;
        }

        return null;
    }

    private static MetaDataType InferMetaDataType(SqlExpression expression)
    {
        SqlExpression unwrapped = UnwrapAliasChain(expression);

        // For name nodes, a declared column definition takes priority over member type info.
        if (unwrapped is INameNode { Info: { } info })
        {
            if (info.EndReference?.Construct is ColumnDefinitionNode2 { DataType: { } columnType })
            {
                return ConvertUserTypeToMetaData(columnType);
            }

            if ((info.EndReference ?? info) is MemberContextInfo { TypeInfo: { } typeInfo }
                && typeInfo.DataType is OmniType dataType and not (OmniType.Invalid or OmniType.UserDefinedType))
            {
                // Precision falls back to SizeLimit, so a typed member with no precision but a
                // size limit of 30 gives precision 30.
                return new MetaDataType(dataType, typeInfo.Precision ?? typeInfo.SizeLimit, typeInfo.Scale);
            }
        }

        // Literals get fixed default types. A quoted string is sized by the length of the text
        // GetName returns.
        return unwrapped switch
        {
            QuotedStringLiteral literal => new MetaDataType(OmniType.Varchar, literal.GetName().Length),
            RealLiteral2 => new MetaDataType(OmniType.Decimal, 10, 2),
            NumericLiteral => new MetaDataType(OmniType.Int),
            GenericNode => new MetaDataType(OmniType.Bool),
            _ => null
        };
    }

    /// <summary>
    /// Both operands are typed recursively and combined with the merge rules, so nested expressions
    /// merge from the bottom up.
    /// </summary>
    private static MetaDataType MergeOperandTypes(BinaryExpression2 binary)
    {
        MetaDataType left = GetMetaDataType(binary.Left);
        MetaDataType right = GetMetaDataType(binary.Right);
        return MergeMetaDataTypes(left, right);
    }

    private static SqlExpression UnwrapAliasChain(SqlExpression expression)
    {
        if (expression == null)
        {
            return null;
        }

        // Strips any depth of delegating wrappers. A null Inner6 ends the loop and returns null.
        while (expression is DelegatingExpression wrapper)
        {
            expression = wrapper.Inner6;
        }

        return expression;
    }
}
