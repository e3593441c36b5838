/*
 * Works out which columns a SQL Server query exposes and what data type each one has, so that
 * names can be bound during semantic analysis. A query statement is reduced to its query
 * specification, and each select item becomes a column context whose type comes from
 * ResolveMetaDataType. Table sources in a FROM clause (tables, joins, subqueries and table
 * functions) are searched through the binder's Scope first and then through object lookup,
 * optionally narrowed by a qualifier. Every binder reads from one frozen master context that is
 * built lazily and shared by all instances.
 */
using System;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Linq;
using Util;
using Util.Extensions;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Omni;
using Parser.TSQL.Base;
using DerivedTableType = Parser.TSQL.Base.DerivedTableType;
using TableJoinType = Parser.TSQL.Base.TableJoinType;
using TypeType = Parser.Omni.TypeType;
using Parser.TSQL.Base.Ast;


namespace Parser.TSQL.SqlServer.Binding;

/// <summary>
/// Binds names in TSQL statements to their semantic information.
/// </summary>
public partial class SqlServerBinder : BaseBinder
{
    private readonly List<SemanticError> errors = new List<SemanticError>();
    
    
    /// <summary>
    /// When no context manager is given, a new one is created on top of the shared master context;
    /// Scope is then taken from that manager, so both always refer to the same scope.
    /// </summary>
    public SqlServerBinder(
        SqlServerContextManager context = null)
    {
        // Initialize context
        Context = context ?? new SqlServerContextManager(SharedMasterContext);

        // Expose the scope
        Scope = Context.Scope;
    }

    
    #region Optimizations
    
    
    /// <summary>
    /// Ranks numeric types for ResolveCommonType, where the higher rank wins; Int and SmallMoney
    /// share rank 3, so a tie between them goes to the right-hand type (Int vs BigInt gives BigInt,
    /// 3 &lt; 5).
    /// </summary>
    private static readonly FrozenDictionary<OmniType, int>
        numericTypePrecedence = new Dictionary<OmniType, int>
        {
            { OmniType.TinyInt, 1 },
            { OmniType.SmallInt, 2 },
            { OmniType.Int, 3 },
            { OmniType.SmallMoney, 3 },
            { OmniType.Money, 6 },
            { OmniType.BigInt, 5 },
            { OmniType.Float, 9 },
            { OmniType.Decimal, 7 },
            { OmniType.Numeric, 8 }
        }.ToFrozenDictionary();
    
    
    /// <summary>
    /// Ranks string types for ResolveCommonType, where the higher rank wins: Varchar (2) combined
    /// with NVarchar (5) gives NVarchar, and either combined with NVarcharMax (8) gives
    /// NVarcharMax.
    /// </summary>
    private static readonly FrozenDictionary<OmniType, int>
        stringTypePrecedence = new Dictionary<OmniType, int>
        {
            { OmniType.Char, 1 },
            { OmniType.Varchar, 2 },
            { OmniType.Text, 3 },
            { OmniType.NChar, 4 },
            { OmniType.NVarchar, 5 },
            { OmniType.NText, 6 },
            { OmniType.VarcharMax, 7 },
            { OmniType.NVarcharMax, 8 }
        }.ToFrozenDictionary();
    
    #endregion Optimizations
    
    
    #region Master Context


    /// <summary>
    /// Lazy&lt;T&gt; runs CreateMasterContext only once, on the first read of SharedMasterContext,
    /// and every binder then shares that single instance.
    /// </summary>
    private static readonly Lazy<SqlServerContextManager>
        masterContext = new(CreateMasterContext);


    public static SqlServerContextManager SharedMasterContext
        => masterContext.Value;


    /// <summary>
    /// The order matters here: the database name is set and the built-in objects are added before
    /// Freeze, so the context is complete before any binder reads it.
    /// </summary>
    private static SqlServerContextManager CreateMasterContext()
    {
        var ctx = new SqlServerContextManager(
            new SqlServerSemanticSqlEngine(),
            Meta.IdentifierComparisonMode.AlwaysInsensitive);

        ctx.SetDatabaseName("master");

        ctx.AddObjects(
            BuildMasterContext());

        ctx.Freeze();

        return ctx;
    }


    #endregion Master Context
    
    
    #region BindQueryStatement(s)

    private static readonly Lazy<IReadOnlyCollection<ContextInfo>>
        builtInObjects = new(BuiltInObjects.Populate);
    

    /// <summary>
    /// Collects the columns produced by the statement's body expression into a new array.
    /// </summary>
    private ContextInfo[] GetContextsFromQueryStatement(
        QueryExpressionNode node)
    {
        var scopeItems = new List<ContextInfo>();

        var info = GetContextsFromQueryExpression(
            node.Body);

        scopeItems.AddRange(info);

        return
            scopeItems
                .ToArray();
    }

    
    /// <summary>
    /// A query expression without a direct specification is followed through Inner4, repeatedly,
    /// until one with a Query is reached.
    /// </summary>
    private ContextInfo[] GetContextsFromQueryExpression(
        QueryExpression2 expression)
    {
        if (expression.Query == null)
            return GetContextsFromQueryExpression(expression.Inner4);

        return GetContextsFromQuerySpecification(
            expression.Query);
    }

    
    
    /// <summary>
    /// Turns each select item into column contexts, in select-list order; QueryState is passed by
    /// ref so helper calls add to the same Columns list.
    /// </summary>
    private ContextInfo[] GetContextsFromQuerySpecification(
        QuerySpecification node)
    {
        QueryState state = default;
        state.Query = node;
        state.Binder = this;
        state.Contexts = new List<ContextInfo>();
        state.Counter = 1;

        foreach (AssignmentNode2 item in state.Query.SelectClause.Nodes)
        {
            // An item counts as named when it has a target name or a data-type literal, and that
            // text becomes the column name.
            if (item.Target != null || item.DataType != null)
            {
                var identifier = item.Target?.Name ?? item.DataType?.LiteralValue();

                var type = ResolveMetaDataType(item.Value);
                // When the type cannot be resolved, or is a user-defined type, column building is
                // handed to BuildMemberContexts, which receives the name and the shared state.
                if (type == null || type.Type == OmniType.UserDefinedType)
                {
                    BuildMemberContexts(item, identifier, ref state);
                }
                else
                {
                    // A resolved built-in type is wrapped as a base-type derivation and becomes a
                    // single column named after the identifier.
                    var typeInfo = TypeContextInfo.BuildFromMetadataType(
                        type, null, TypeType.BaseTypeDerivation);

                    var member = new MemberContextInfo(
                        SimpleName.Create(identifier).FullName2,
                        ResolvedKind.Column,
                        typeInfo,
                        ContextType.Column,
                        null,
                        null);

                    // When the value is a name that is already bound, the new column is linked to
                    // the bound item so later lookups can follow the reference.
                    if (item.Value is INameNode { IsResolved: true } nameNode)
                        member.MakeReferenceTo(nameNode.Info);

                    state.Contexts.Add(member);
                }
            }
            else
            {
                // An item with no target and no data type is passed on with a null identifier.
                BuildMemberContexts(item, null, ref state);
            }
        }

        return state.Contexts.ToArray();
    }

    #endregion BindQueryStatement
    
    
    #region BindObjectExpression

    /// <summary>
    /// Flattens the columns of every table source in the FROM list, keeping their order; a missing
    /// clause or list gives an empty array.
    /// </summary>
    private ContextInfo[] GetContextsFromTableSources(
        TableSourceList? fromClause,
        string?          identifier)
    {
        var tableSources = fromClause?.TableSources;
        if (tableSources == null)
            return Array.Empty<ContextInfo>();

        var columns = new List<ContextInfo>();

        // FROM X, Y, Z, or FROM X JOIN Y JOIN Z
        foreach (var item in tableSources)
        {
            var whichColumns = 
                GetContextsFromTableSource(item, identifier);
            
            columns.AddRange(whichColumns);
        }

        return columns.ToArray();
    }

    
    private IReadOnlyCollection<ContextInfo> GetContextsFromTableSource(
        TableSourceNode tableSource,
        string?         identifier)
    {
        // Dispatches on the source kind: derived tables are read from SampleClause and function
        // sources from PivotClause, and any kind not listed yields no columns.
        return tableSource.GetSourceType() switch
        {
            TableSourceType.TableNameAlias =>
                GetContextsFromTable(
                    tableSource.TableReference,
                    identifier),

            TableSourceType.JoinedTable =>
                GetContextsFromJoin(
                    tableSource.JoinedTable,
                    identifier),

            TableSourceType.ParenthesizedJoinedTable =>
                GetContextsFromJoin(
                    tableSource.OperandTable,
                    identifier),

            TableSourceType.DerivedTable =>
                GetContextsFromDerivedTable(
                    tableSource.SampleClause,
                    identifier),

            TableSourceType.UserDefinedFunction =>
                GetContextsFromFunction(
                    tableSource.PivotClause,
                    identifier),

            _ =>
                Array.Empty<ContextInfo>()
        };
    }

    
    /// <summary>
    /// Binds a user-defined function used as a table source in a FROM clause.
    /// Given a table function t(A,B,C), returns "A,B,C" as output columns.
    /// </summary>
    private IReadOnlyCollection<ContextInfo> GetContextsFromFunction(
        TripleOperandNode? udfSource,
        string?            fieldName)
    {
        // A function source with no target name contributes nothing.
        var functionName = udfSource?.Target?.Name;
        if (functionName == null)
            return Array.Empty<ContextInfo>();

        // When a qualifier is given and the source's alias differs from it, the columns are taken
        // from the scope entry stored under the alias instead of from the function definition.
        if (fieldName.HasContent())
        {
            var alias = udfSource.First;
            if (alias != null &&
               !alias.Name.EqualsSimple(fieldName))
            {
                return FindScopedInfo(alias.FullName2)?.Items
                       ?? Array.Empty<ContextInfo>();
            }
        }
        
        var info = FindObjectByName(
            functionName);

        // The looked-up object is used only when it is a function; a table or other object with
        // the same name gives no columns.
        if (info != null && info.Type == ContextType.Function)
            return info.Items;

        return Array.Empty<ContextInfo>();
    }

    
    private IReadOnlyCollection<ContextInfo> GetContextsFromDerivedTable(
        DerivedTableNode derivedTable,
        string?          fieldName)
    {
        // Only subquery derived tables are bound, by reusing the query-statement path; every other
        // derived-table form yields no columns.
        if (derivedTable.GetDerivedTableType() == DerivedTableType.Subquery)
            return GetContextsFromQueryStatement(
                derivedTable.Part1);
            
        return Array.Empty<ContextInfo>();
    }

    
    private IReadOnlyCollection<ContextInfo> GetContextsFromTable(
        NamedObjectReference tableNameAlias,
        string?              fieldName)
    {
        if (fieldName.HasContent())
        {
            var alias = tableNameAlias.Alias;
            if (alias != null &&
               !alias.Name.EqualsSimple(fieldName))
            {
                return FindScopedInfo(alias.FullName2)?.Items 
                       ?? Array.Empty<ContextInfo>();
            }
        }

        // True only when the name carries an explicit schema that is not DefaultSchema.
        var expectedSchema = 
            tableNameAlias.Name.HasSchema() && 
            tableNameAlias.Name.GetSchemaName4() != DefaultSchema;

        // When the qualifier equals the unqualified object name, the scope lookup is skipped and
        // the object is resolved directly; a source such as x.T with a non-default schema x still
        // goes through the scope.
        bool isTableNamedCte =
            fieldName.HasContent() &&
            !expectedSchema &&
            tableNameAlias.Name.GetObjectName4().EqualsSimple(fieldName);

        if (!isTableNamedCte)
        {
            // A scope entry with the full name wins, and its items are returned as aliases through
            // the contexts they refer to (EndReference) where set, as the Sybase binder does.
            var instance = Scope.Find(tableNameAlias.Name.FullName2);
            if (instance != null)
            {
                return instance
                    .Items
                    .Select(static item => item.EndReference ?? item)
                    .ToArray();
            }
        }

        // Falls back to object lookup by name; an unknown object gives an empty result.
        return FindObjectByName(tableNameAlias.Name)?.Items
               ?? Array.Empty<ContextInfo>();
    }


    private IReadOnlyCollection<ContextInfo> GetContextsFromJoin(
        ContextMergeNode joinedTable,
        string?          fieldName)
    {
        var info = 
            new List<ContextInfo>();

        // Only inner, left, right, full outer and cross joins are bound, and any other join type
        // yields no columns.
        var joinType = joinedTable.Modifier.GetJoinType();
        if ((joinType == TableJoinType.InnerJoin) ||
            (joinType == TableJoinType.LeftOuterJoin) ||
            (joinType == TableJoinType.FullOuterJoin) ||
            (joinType == TableJoinType.CrossJoin) ||
            (joinType == TableJoinType.RightOuterJoin))
        {
            // Each side is searched only when CanContributeContext lets it through, so a qualifier
            // that names one table keeps the other side's columns out.
            if (CanContributeContext(
                    joinedTable.Left,
                    fieldName))
            {
                info.AddRange(
                    GetContextsFromTableSource(
                        joinedTable.Left,
                        fieldName));
            }

            if (CanContributeContext(
                    joinedTable.Right,
                    fieldName))
            {
                info.AddRange(
                    GetContextsFromTableSource(
                        joinedTable.Right,
                        fieldName));
            }

            return info;
        }
            
        return Array.Empty<ContextInfo>();
    }

    
    /// <summary>
    /// Rules: a null side never contributes, and with no qualifier every side does; nested joins
    /// always pass so the recursion can filter deeper; otherwise the side's table reference must be
    /// named by the qualifier, and a side without a table reference is skipped.
    /// </summary>
    private static bool CanContributeContext(
        TableSourceNode source,
        string? fieldName)
    {
        if (source == null)
            return false;

        if (!fieldName.HasContent())
            return true;

        var sourceType = source.GetSourceType();
        if (sourceType == TableSourceType.JoinedTable ||
            sourceType == TableSourceType.ParenthesizedJoinedTable)
            return true;

        return source.TableReference?.IsNamed(fieldName) ?? false;
    }
    #endregion

    #region DataTypeHelpers

    /// <summary>
    /// Rules in order: equal types, a missing left, or an Invalid left return the right type, so
    /// two nulls give null; a SqlVariant left, a missing right, or a right whose enum value is zero
    /// return the left; a SqlVariant right returns the right. Two numeric types give the
    /// higher-ranked type, with precision and scale from MaxLength; two string types return the
    /// higher-ranked input unchanged; any mixed pair returns the left.
    /// </summary>
    internal static MetaDataType ResolveCommonType(
        MetaDataType? leftType,
        MetaDataType? rightType)
    {
        var l = leftType?.Type;
        var r = rightType?.Type;
        if (l == r || !l.HasValue || l == OmniType.Invalid)
            return rightType!;
        
        if (l == OmniType.SqlVariant || r == null || (int)r == 0)
            return leftType!;
        
        if (r == OmniType.SqlVariant)
            return rightType!;
        
        var numericLeft  = numericTypePrecedence.TryGetValue(leftType!.Type,  out var nl);
        var numericRight = numericTypePrecedence.TryGetValue(rightType!.Type, out var nr);
        var stringLeft   = stringTypePrecedence.TryGetValue(leftType!.Type,  out var sl);
        var stringRight  = stringTypePrecedence.TryGetValue(rightType!.Type, out var sr);

        if (numericLeft && numericRight)
        {
            var precision = MaxLength(
                leftType.Precision, 
                rightType.Precision);

            var scale = MaxLength(
                leftType.Scale, rightType.Scale);

            // A tie in rank favours the right type, so SmallMoney combined with Int gives Int.
            if (nl <= nr)
                return new MetaDataType(rightType.Type, precision, scale);

            return new MetaDataType(leftType.Type, precision, scale);
        }

        if (stringLeft && stringRight)
        {
            if (sl <= sr)
                return rightType;
                
            return leftType;
        }
        
        return leftType;
    }

    
    /// <summary>
    /// Finds the static type of an expression by its node shape: declared types are read directly,
    /// operator forms follow their left operand, binary expressions combine both sides, resolved
    /// names recurse into the expression they refer to, and calls are matched by upper-cased name.
    /// </summary>
    private static MetaDataType? ResolveMetaDataType(
        SqlExpression? expression)
    {
        if (expression == null)
            return null;

        // Wrapper layers are stripped first so the type checks below see the real node.
        var expr = UnwrapExpression(expression);

        if (expr is PredicateExpression predicate)
            return ToMetaDataType(predicate.Selector);

        if (expr is TypedPairNode typedPair)
            return ToMetaDataType(typedPair.Value);

        if (expr is BinaryTypedNode binaryTyped)
            return ResolveMetaDataType(binaryTyped.LeftTyped);

        if (expr is BinaryOperatorNode binaryOperator)
            return ResolveMetaDataType(binaryOperator.LeftOperand);

        if (expr is BinaryExpression2 binary)
            return ResolveBinaryExpressionType(binary);

        // Only the first entry of OtherItems decides the type.
        if (expr is ClauseListNode4 clauseList)
            return ResolveMetaDataType(clauseList.OtherItems[0]);

        if (expr is ExtendedStatement extended)
            return ResolveMetaDataType(extended.Right);

        if (expr is INameNode { IsResolved: true, Info.Construct: SqlExpression referenced })
            return ResolveMetaDataType(referenced);

        // Every AliasedNode is typed as Int, whatever it contains.
        if (expr is AliasedNode)
            return new MetaDataType(OmniType.Int);

        // Anything that is not a call is passed to InferMetaDataType with the original expression,
        // which unwraps it again.
        if (expr is not QueryOptionsNode function)
            return InferMetaDataType(expression);

        // The name is upper-cased so the comparisons below ignore case.
        var name = function.Name.GetObjectName4().ToUpperInvariant();

        // These calls take the type of their first argument.
        if (name == StringResolver.GetString(-322445247) ||
            name == StringResolver.GetString(-322561641) ||
            name == StringResolver.GetString(-322439159) ||
            name == StringResolver.GetString(-322558392) ||
            name == StringResolver.GetString(-322447151) ||
            name == StringResolver.GetString(-322562328) ||
            name == StringResolver.GetString(-322560514) ||
            name == StringResolver.GetString(-322560763) ||
            name == StringResolver.GetString(-322443856) ||
            name == StringResolver.GetString(-322560696) ||
            name == StringResolver.GetString(-322558353) ||
            name == StringResolver.GetString(-322439146) ||
            name == StringResolver.GetString(-322444977) ||
            name == StringResolver.GetString(-322443730))
            return ResolveMetaDataType(function.Options[0].Operand);

        // These calls return a fixed Varchar of length 255.
        if (name == StringResolver.GetString(-322550968) ||
            name == StringResolver.GetString(-322443282) ||
            name == StringResolver.GetString(-322551000) ||
            name == StringResolver.GetString(-322550950))
            return new MetaDataType(OmniType.Varchar, 255);

        // These calls return Int.
        if (name == StringResolver.GetString(-322444067) ||
            name == StringResolver.GetString(-322567707) ||
            name == StringResolver.GetString(-322438180) ||
            name == StringResolver.GetString(-322550983) ||
            name == StringResolver.GetString(-322567071) ||
            name == StringResolver.GetString(-322564569) ||
            name == StringResolver.GetString(-322546681) ||
            name == StringResolver.GetString(-322564522) ||
            name == StringResolver.GetString(-322567698))
            return new MetaDataType(OmniType.Int);

        // These calls return DateTime2 with precision 0.
        if (name == StringResolver.GetString(-322439008) ||
            name == StringResolver.GetString(-322561564) ||
            name == StringResolver.GetString(-322564532) ||
            name == StringResolver.GetString(-322561787))
            return new MetaDataType(OmniType.DateTime2, 0);

        if (name == StringResolver.GetString(-322444226))
            return new MetaDataType(OmniType.Varchar, 36);

        // This call takes its type from its second argument.
        if (name == StringResolver.GetString(-322561889))
            return ResolveMetaDataType(function.Options[1].Operand);

        if (name == StringResolver.GetString(-322567829) ||
            name == StringResolver.GetString(-322440597) ||
            name == StringResolver.GetString(-322441949) ||
            name == StringResolver.GetString(-322566353))
            return ResolveMetaDataType(function.Options[0].Operand);

        // An unrecognised call returns null, which sends a select item down the
        // BuildMemberContexts path.
        return null;
    }
    #endregion DataTypeHelpers

    
    #region ContextInfo Helpers

    /// <summary>
    /// The cast through object requires the reference to actually be a DataTypeSpecifier, or it
    /// throws InvalidCastException; precision and scale come from the first and second child values
    /// and are null when those are absent.
    /// </summary>
    private static MetaDataType ToMetaDataType(
        DataTypeReference dataType)
    {
        var specifier = (DataTypeSpecifier)(object)dataType;

        var result = new MetaDataType
        {
            Type = AstConverter.ToOmniType(dataType.GetDataType()),
            UserDefinedName = specifier.TypeName?.FullName2,
            Precision = (int?)dataType.FirstChild?.AsDecimalValue(),
            Scale = (int?)dataType.SecondChild?.AsDecimalValue()
        };
        
        return result;
    }

    
    /// <summary>
    /// Helper to safely extract MemberContextInfo, handling forwarded references (aliases).
    /// </summary>
    private static MemberContextInfo? AsMemberContext(
        ContextInfo info)
    {
        // 1. Try standard cast
        if (info is MemberContextInfo { TypeInfo: not null } member)
            return member;

        // 2. Handle Forwarded Reference (Alias)
        if (info.EndReference is MemberContextInfo { TypeInfo: not null } annex)
            return annex;

        // 3. Fail gracefully
        return null;
    }
    #endregion ContextInfo Helpers
    
    #region Expression Helpers

    /// <summary>
    /// Fallback typing: a bound name first uses the declared column type it ends at, then the type
    /// recorded on its member context; otherwise a few literal kinds get fixed types.
    /// </summary>
    private static MetaDataType? InferMetaDataType(
        SqlExpression expression)
    {
        var expr =
            UnwrapExpression(expression);

        if (expr is INameNode n && n.Info is { } info)
        {
            if (info.EndReference?.Construct is ColumnDefinitionNode2 { DataType: { } columnType })
                return ToMetaDataType(columnType);

            // Invalid and user-defined types are rejected here, and the length comes from
            // Precision or, if that is missing, SizeLimit.
            if ((info.EndReference ?? info) is MemberContextInfo { TypeInfo: { } ctxItem } &&
                ctxItem.DataType is { } itm and not OmniType.Invalid and not OmniType.UserDefinedType)
            {
                var length = ctxItem.Precision ?? ctxItem.SizeLimit;
                return new MetaDataType(itm, length, ctxItem.Scale);
            }
        }
        
        switch (expr)
        {
            case QuotedStringLiteral text:
                // The length is taken from GetName(), so a longer string gives a longer Varchar.
                return new MetaDataType(OmniType.Varchar, text.GetName().Length);
            case RealLiteral2:
                // Every real literal gets Decimal(10,2), regardless of how many digits it has.
                return new MetaDataType(OmniType.Decimal, 10, 2);
            case NumericLiteral:
                return new MetaDataType(OmniType.Int);
            case GenericNode:
                return new MetaDataType(OmniType.Bool);
        }
        
        // Any other unbound node has no inferable type.
        return null;
    }
    
    

    /// <summary>
    /// Both operands are typed on their own and then merged, so Int + Decimal gives Decimal through
    /// the numeric ranking.
    /// </summary>
    private static MetaDataType ResolveBinaryExpressionType(
        BinaryExpression2 operation)
    {
        var leftType  = ResolveMetaDataType(
            operation.Left);

        var rightType = ResolveMetaDataType(
            operation.Right);

        return ResolveCommonType(leftType, rightType);
    }

    #endregion

    #region Inferrence

    private static SqlExpression? UnwrapExpression(
        SqlExpression? node)
    {
        // Strips nested DelegatingExpression layers through Inner6; a null input stays null.
        while (node is DelegatingExpression wrapper)
            node = wrapper.Inner6;

        return node;
    }

    #endregion Inferrence
}
