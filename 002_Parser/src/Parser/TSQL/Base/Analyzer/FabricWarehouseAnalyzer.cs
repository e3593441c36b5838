/*
 * Walks each statement of a parsed script and collects, as message strings, the constructs the
 * target warehouse rejects or limits. It returns them with duplicates removed. DetectLimitations
 * drives the work: it flattens each statement into its descendant nodes and keeps only those
 * IsApplicable accepts. It then hands the statement and that filtered array to every detector in a
 * fixed order. The three frozen name sets are shared read-only lookups used both by the filter and
 * by the name detectors, so a name must pass both to be reported.
 */
#nullable enable
using System.Collections.Frozen;
using Parser.Base;
using Util;
using Util.Extensions;

namespace Parser.TSQL.Base.Analyzer;

/// <summary>
/// Analyzes patterns in a T-SQL Script, and returns required limitations in Microsoft Fabric Warehouse.
/// This analyzer checks for T-SQL syntax that is not supported or has limitations in Microsoft Fabric Warehouse.
/// See: https://learn.microsoft.com/en-us/fabric/data-warehouse/tsql-surface-area
/// </summary>
public static class FabricWarehouseAnalyzer
{
    /// <summary>
    /// Option names matched case-insensitively against the unqualified object name of a query
    /// option node. A hit here is what lets such a node through IsApplicable and into
    /// DetectUnsupportedFunctions. The set is built once at type initialization and only read
    /// afterwards.
    /// </summary>
    private static readonly FrozenSet<string> _supportedUnsupportedOptions = new[]
    {
        StringResolver.GetString(-322549071), StringResolver.GetString(-322549088),
        StringResolver.GetString(-322549041), StringResolver.GetString(-322548998),
        StringResolver.GetString(-322549022), StringResolver.GetString(-322549229),
        StringResolver.GetString(-322549187), StringResolver.GetString(-322549201),
        StringResolver.GetString(-322549155), StringResolver.GetString(-322549178),
        StringResolver.GetString(-322549131), StringResolver.GetString(-322549150),
        StringResolver.GetString(-322548342), StringResolver.GetString(-322548300),
        StringResolver.GetString(-322548257), StringResolver.GetString(-322548284),
        StringResolver.GetString(-322548247), StringResolver.GetString(-322548459),
        StringResolver.GetString(-322548423), StringResolver.GetString(-322548448),
        StringResolver.GetString(-322548404), StringResolver.GetString(-322548357),
        StringResolver.GetString(-322548579), StringResolver.GetString(-322548608),
        StringResolver.GetString(-322548570), StringResolver.GetString(-322548521),
        StringResolver.GetString(-322548482), StringResolver.GetString(-322548502),
        StringResolver.GetString(-322548711), StringResolver.GetString(-322548673),
        StringResolver.GetString(-322548689), StringResolver.GetString(-322548703),
        StringResolver.GetString(-322548655), StringResolver.GetString(-322548671),
        StringResolver.GetString(-322548628), StringResolver.GetString(-322547815),
        StringResolver.GetString(-322547839), StringResolver.GetString(-322547796),
        StringResolver.GetString(-322547751), StringResolver.GetString(-322547771),
        StringResolver.GetString(-322547737), StringResolver.GetString(-322547908),
        StringResolver.GetString(-322547926), StringResolver.GetString(-322547876),
        StringResolver.GetString(-322547892), StringResolver.GetString(-322547848),
        StringResolver.GetString(-322547863), StringResolver.GetString(-322548074),
        StringResolver.GetString(-322548096), StringResolver.GetString(-322548047),
        StringResolver.GetString(-322548001), StringResolver.GetString(-322548018),
        StringResolver.GetString(-322548029), StringResolver.GetString(-322547982),
        StringResolver.GetString(-322548194), StringResolver.GetString(-322548222),
        StringResolver.GetString(-322548927), StringResolver.GetString(-322548180),
        StringResolver.GetString(-322548140), StringResolver.GetString(-322548159),
        StringResolver.GetString(-322548113), StringResolver.GetString(-322551406),
        StringResolver.GetString(-322551421), StringResolver.GetString(-322551376),
        StringResolver.GetString(-322551331), StringResolver.GetString(-322551353),
        StringResolver.GetString(-322551309), StringResolver.GetString(-322551328),
        StringResolver.GetString(-322551545), StringResolver.GetString(-322551498),
        StringResolver.GetString(-322551517), StringResolver.GetString(-322551467),
        StringResolver.GetString(-322551483), StringResolver.GetString(-322551443),
        StringResolver.GetString(-322551649), StringResolver.GetString(-322551677),
        StringResolver.GetString(-322551640)
    }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);
    
    /// <summary>
    /// Names checked, with the same ignore-case comparison, against the full text of a wrapped
    /// expression's inner part or of an unqualified name node. Used by both DetectUnsupportedDmvs
    /// overloads and by IsUnsupportedName.
    /// </summary>
    private static readonly FrozenSet<string> _supportedUnsupportedFunctions = new[]
    {
        StringResolver.GetString(-322551591), StringResolver.GetString(-322551611),
        StringResolver.GetString(-322551566), StringResolver.GetString(-322551778),
        StringResolver.GetString(-322551789), StringResolver.GetString(-322551748),
        StringResolver.GetString(-322551763), StringResolver.GetString(-322551714),
        StringResolver.GetString(-322551730), StringResolver.GetString(-322551743),
        StringResolver.GetString(-322551703), StringResolver.GetString(-322550889),
        StringResolver.GetString(-322550911), StringResolver.GetString(-322550865),
        StringResolver.GetString(-322548890), StringResolver.GetString(-322550823),
        StringResolver.GetString(-322550841), StringResolver.GetString(-322550795),
        StringResolver.GetString(-322551010), StringResolver.GetString(-322551027)
    }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);
    
    /// <summary>
    /// Unlike the set above, this one is matched only against the object-name part, so a name is
    /// caught whether or not it carries a schema.
    /// </summary>
    private static readonly FrozenSet<string> _supportedUnsupportedDateTypes = new[]
    {
        StringResolver.GetString(-322550983), StringResolver.GetString(-322551000),
        StringResolver.GetString(-322550950), StringResolver.GetString(-322550968),
        StringResolver.GetString(-322550924)
    }.ToFrozenSet(StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Returns the distinct findings for the whole script. An empty array means either that nothing
    /// was found or that the script could not be analyzed.
    /// </summary>
    public static string[] DetectLimitations(BaseCompilationUnit? unit)
    {
        // A null unit, or one with syntax errors, yields no findings at all rather than a partial
        // result drawn from a broken tree.
        if (unit == null || unit.HasSyntaxErrors)
            return [];

        var res = new List<string>();

        // Each statement is checked on its own, so a finding is raised only by constructs inside
        // that statement's subtree.
        foreach (AstNode statement in unit.Statements)
        {
            // The filtered descendants are materialized once so the many detectors below share one
            // walk. A detector sees only node kinds that IsApplicable accepts, so a detector for a
            // new node type also needs a matching case there.
            var nodes = statement.GetAllChildrenRecursivelyOfType<AstNode>().Where(IsApplicable).ToArray();

            // The order of these calls fixes the order of first appearance of each message in the
            // result. Some detectors look only at the root statement, others only at the filtered
            // nodes.
            res.AddRange(DetectTransientErrorOptionAlterDatabase(statement));
            res.AddRange(DetectTransientErrorOption(statement));
            res.AddRange(DetectUnsupported<TwoBranchStatement>(statement,nodes, StringResolver.GetString(-322551139)));
            res.AddRange(DetectUnsupported<PairedClauseNode>(statement,nodes, StringResolver.GetString(-322551157)));
            res.AddRange(DetectUnsupported<CreateUserTypeStatement>(statement,nodes, StringResolver.GetString(-322551109)));
            res.AddRange(DetectUnsupported<ForClauseNode>(statement,nodes, StringResolver.GetString(-322551127)));
            res.AddRange(DetectUnsupportedIsolationLevel(nodes.OfType<SetStatement>()));
            res.AddRange(DetectUnsupportedExecOptions(statement, nodes.OfType<ExecuteAsStatement>()));
            res.AddRange(DetectUnsupportedExec(statement, nodes.OfType<InsertStatement>()));
            res.AddRange(DetectMultipleColumns(statement));
            res.AddRange(DetectRecursiveCte(nodes.OfType<SelectStatement>()));
            res.AddRange(DetectUnsupported<QuadPartNode>(statement,nodes,StringResolver.GetString(-322551089)));
            res.AddRange(DetectUnsupported<CreateTriggerStatement>(statement,nodes,StringResolver.GetString(-322551103)));
            res.AddRange(DetectUnsupported<SubqueryStatement>(statement,nodes, StringResolver.GetString(-322551062)));
            res.AddRange(DetectUnsupported<SubqueryStatement>(statement,nodes, string.Empty).Where(s => s.Length > 0));
            res.AddRange(DetectUnsupported<WrappedNode5>(statement,nodes, StringResolver.GetString(-322551269)));
            res.AddRange(DetectUnsupportedFunctions(nodes.OfType<QueryOptionsNode>()));
            res.AddRange(DetectUnsupportedDmvs(nodes.OfType<FullyQualifiedNameNode>()));
            res.AddRange(DetectUnsupportedDmvs(nodes.OfType<WrappedExpressionNode>()));
            res.AddRange(DetectUnsupportedHintOptions(nodes));
            res.AddRange(DetectFullTextSearch(nodes));
            res.AddRange(DetectIdentity(nodes));
            res.AddRange(DetectImplicitlyDontSupportWithSetXact(nodes.OfType<SetOnOffOption>()));
        }
        // Distinct keeps the first occurrence of each message in order, so a construct repeated in
        // many statements, or matched by several detectors, is reported once.
        return res.Distinct().ToArray();
    }

    /// <summary>
    /// Reports one finding when the statement contains both an expression pair node and a wrapped
    /// expression with the matching inner name. The two may be different nodes anywhere in the
    /// statement.
    /// </summary>
    private static IEnumerable<string> DetectIdentity(AstNode[] nodes)
    {
        bool isIdentity = false, isGreatWarehouse = false;
        foreach (var node in nodes)
        {
            if (isIdentity == false && node is ExpressionPairNode)
                isIdentity = true;
            if (isGreatWarehouse == false && node is WrappedExpressionNode id && id.Inner9.Name.EqualsSimple(
                    StringResolver.GetString(-322551291)))
                isGreatWarehouse = true;
            // Stops scanning once both flags are set, since later nodes cannot change the result.
            if (isIdentity && isGreatWarehouse)
                break;
        }

        return isIdentity && isGreatWarehouse ? [
            StringResolver.GetString(-322551246)
        ] : [];
    }

    /// <summary>
    /// Flags a common table expression that names itself in its own body. Each entry of bauz pairs
    /// a CTE name (Key) with its definition (Value), and the names collected from the body are
    /// compared with the key, ignoring names that have a parent part. For example, a CTE named x
    /// whose body selects from x is reported, while one reading s.x is not.
    /// </summary>
    private static IEnumerable<string> DetectRecursiveCte(IEnumerable<AstNode> nodes)
    {
        foreach (var node in nodes)
        {
            if (node is not SelectStatement { WithClause: not null } select)
                continue;

            foreach (var cte in select.WithClause.Items)
            {
                var names = cte.Value.Body.GetSelectItems().Select(n => n.FullName2).ToArray();
                if (names.Any(name => !name.HasParent() && name.Is(cte.Key.AsString)))
                    yield return StringResolver.GetString(-322549113);
            }
        }
    }

    /// <summary>
    /// Reports only when the root statement is a table definition with two or more columns. One
    /// column gives nothing, and nested nodes are never checked.
    /// </summary>
    private static IEnumerable<string> DetectMultipleColumns(AstNode statement)
    {
        if (statement is TableDefinitionStatement2 { Columns.Count: > 1 })
            return [StringResolver.GetString(-322551217)];

        return [];
    }

    /// <summary>
    /// When the root is itself an execute-as statement, its options text is compared by exact
    /// string equality and at most one finding is returned without looking further. Otherwise each
    /// nested execute-as node whose option name matches through Is adds the same message.
    /// </summary>
    private static IEnumerable<string> DetectUnsupportedExecOptions(AstNode statement, IEnumerable<AstNode> nodes)
    {
        if (statement is ExecuteAsStatement { Options: { } options } && options.AsString == StringResolver.GetString(-322548983))
            return [
                StringResolver.GetString(-322548944)
            ];

        return nodes.OfType<ExecuteAsStatement>()
            .Where(set => set.Options?.FullName2.Is(
                StringResolver.GetString(-322548983)) ?? false)
            .Select(_ => StringResolver.GetString(-322548944));
    }

    /// <summary>
    /// Same shape as the execute check: a root insert with a Where part yields one finding.
    /// Otherwise every nested insert with one adds a copy, which the final Distinct collapses.
    /// </summary>
    private static IEnumerable<string> DetectUnsupportedExec(AstNode statement, IEnumerable<AstNode> nodes)
    {
        if (statement is InsertStatement { Where: not null })
            return [
                StringResolver.GetString(-322548901)
            ];

        return nodes.OfType<InsertStatement>()
            .Where(set => set != null && set.Where != null)
            .Select(_ => StringResolver.GetString(-322548901));
    }

    /// <summary>
    /// Generic presence check. The message is returned once if the root statement is of type T, and
    /// otherwise once per node of type T in the filtered array. That array only holds T if
    /// IsApplicable lets the type through.
    /// </summary>
    private static IEnumerable<string> DetectUnsupported<T>(AstNode? parent,
        IEnumerable<AstNode> nodes,
        string orWith) where T : AstNode
    {
        var orWithStatement = orWith;
        
        if (parent is T)
            return [orWithStatement];

        return nodes.OfType<T>().Select(_ => orWithStatement);
    }

    /// <summary>
    /// Applies only to ALTER TABLE. An add carrying no constraint item is reported. An alter-column
    /// is reported when it has no storage options, or when any option is other than adding or
    /// dropping a mask. For example, an alter-column with only an add-mask option gives nothing,
    /// while one with a mask option plus another option is reported. Other alter kinds give
    /// nothing.
    /// </summary>
    private static IEnumerable<string> DetectTransientErrorOption(AstNode statement)
    {
        if (statement is not AlterTableStatement3 stmt)
            return [];

        // True when at least one item is a constraint; only the Add branch uses it.
        var any = stmt.ConstraintItems.Any(n => n.GetTableItemType() == TableItemType.Constraint);
        return stmt.GetAlterType() switch
        {
            AlterTableType.Add when !any => [StringResolver.GetString(-322551184)],
            AlterTableType.AlterColumn when stmt.Storage.Constraints.Count == 0 || stmt.Storage.Constraints.Any(s =>
                s.GetOptionType() is not (AlterColumnOptionType.AddMasked or
                    AlterColumnOptionType.DropMasked)) =>
                [StringResolver.GetString(-322550379)],
            _ => []
        };
    }

    /// <summary>
    /// Reports when the statement is a pair statement whose left side contains either marker
    /// string. For any other statement dbStmt is null, the comparison with true fails, and the
    /// result is empty.
    /// </summary>
    private static IEnumerable<string> DetectTransientErrorOptionAlterDatabase(AstNode statement)
    {
        var dbStmt = statement as PairStatement;
        return dbStmt?.Left.AsString.ContainsAnyOf([
            StringResolver.GetString(-322550348), StringResolver.GetString(-322509685)
        ]) == true ? [StringResolver.GetString(-322550356)]: [];
    }
    
    /// <summary>
    /// One message per SET statement of the isolation-level kind. The row-count kind also passes
    /// IsApplicable but is not matched here.
    /// </summary>
    private static IEnumerable<string> DetectUnsupportedIsolationLevel(IEnumerable<AstNode> nodes)
    {
        return nodes.OfType<SetStatement>()
            .Where(i => i.GetSetKind() == SetType.TransactionIsolationLevel)
            .Select(_ => StringResolver.GetString(-322548738));
    }
    
    /// <summary>
    /// One message per on/off SET option of the XactAbort item type. The filter already admits only
    /// that type, so the Where repeats its test.
    /// </summary>
    private static IEnumerable<string> DetectImplicitlyDontSupportWithSetXact(IEnumerable<SetOnOffOption> nodes)
    {
        return nodes
            .Where(i => i.GetItemType() == SetOnOffItemType.XactAbort)
            .Select(_ => StringResolver.GetString(-322548968));
    }
    
    /// <summary>
    /// Reports the uppercased name of each query option whose unqualified object name is in the
    /// options set. One name is exempt only when its single operand is a wrapped expression with a
    /// particular inner name. With that exact single operand it is skipped, while any other operand
    /// list, including two operands or none, still reports it.
    /// </summary>
    private static IEnumerable<string> DetectUnsupportedFunctions(IEnumerable<QueryOptionsNode> nodes)
    {
        return nodes
            .Where(s =>
                !s.Name.HasSchema() && _supportedUnsupportedOptions.Contains(s.Name.GetObjectName4()) &&
                (!s.Name.GetObjectName4().EqualsSimple(StringResolver.GetString(-322548927)) ||
                 s.Options is not [{ Operand: WrappedExpressionNode n }] ||
                 !n.Inner9.Name.EqualsSimple(StringResolver.GetString(-322548890))))
            .Select(b => b.Name.AsString.ToUpper())
            .Distinct();
    }
    
    /// <summary>
    /// Wrapped expressions reach here only if their inner name matched one of the two names
    /// IsApplicable checks, so this set test narrows an already short list. The reported text is
    /// the uppercased inner part.
    /// </summary>
    private static IEnumerable<string> DetectUnsupportedDmvs(IEnumerable<WrappedExpressionNode> nodes)
    {
        return nodes
            .Where(s => _supportedUnsupportedFunctions.Contains(s.Inner9.AsString))
            .Select(b => b.Inner9.AsString.ToUpper())
            .Distinct();
    }    
    
    /// <summary>
    /// Because &amp;&amp; binds tighter than ||, a name is reported when it is unqualified and in
    /// the functions set. It is also reported when its object name is in the date-types set,
    /// whatever its schema.
    /// </summary>
    private static IEnumerable<string> DetectUnsupportedDmvs(IEnumerable<FullyQualifiedNameNode> nodes)
    {
        return nodes
            .Where(s =>
                !s.HasSchema() && _supportedUnsupportedFunctions.Contains(s.AsString) ||
                _supportedUnsupportedDateTypes.Contains(s.GetObjectName4()))
            .Select(b => b.AsString.ToUpper())
            .Distinct();
    }
    
    /// <summary>
    /// Every name used in an XML method or XML nodes context maps to the same message, and Distinct
    /// returns it once.
    /// </summary>
    private static IEnumerable<string> DetectUnsupportedHintOptions(IEnumerable<AstNode> nodes)
    {
        return nodes.OfType<FullyQualifiedNameNode>()
            .Where(s => s.Info?.Type is 
                ContextType.XmlMethod or ContextType.XmlNodes).Select(_ => 
                StringResolver.GetString(-322549095))
            .Distinct();
    }

    /// <summary>
    /// Returns one message if any full-text search node exists in the statement, however many there
    /// are.
    /// </summary>
    private static IEnumerable<string> DetectFullTextSearch(IEnumerable<AstNode> nodes)
    {
        return nodes.Any(n => n is FullTextSearchNode)
            ? [StringResolver.GetString(-322550326)]
            : [];
    }

    /// <summary>
    /// Decides which descendants the detectors may see. Some types pass unconditionally, and others
    /// pass only when they carry the trait a detector looks for, which keeps the shared array
    /// small. A select passes if it has a WITH clause, which DetectRecursiveCte needs, or if the
    /// chained object name in its select clause starts with the given prefix; a null anywhere in
    /// that chain counts as false.
    /// </summary>
    private static bool IsApplicable(AstNode node)
    {
        return node switch
        {
            QuadPartNode
                or TwoBranchStatement or BulkInsertStatement2
                or MergeStatement8 or CreateUserTypeStatement
                or ScriptBlockNode or PairedClauseNode
                or ComparisonNode or FramePair
                or CreateTriggerStatement or SubqueryStatement
                or WrappedNode5 or ForClauseNode => true,
            InsertStatement insert => insert.Where != null,
            SetStatement set => set.GetSetKind() is SetType.RowCount or SetType.TransactionIsolationLevel,
            SetOnOffOption option => option.GetItemType() == SetOnOffItemType.XactAbort,
            QueryOptionsNode query => query.Name != null && !query.Name.HasSchema() &&
                                      _supportedUnsupportedOptions.Contains(query.Name.GetObjectName4()),
            FullyQualifiedNameNode name => IsUnsupportedName(name),
            ExecuteAsStatement execute => execute.Options?.FullName2.Is(StringResolver.GetString(-322548983)) ?? false,
            SelectStatement select => select.WithClause != null ||
                                      select.SelectClause?.Body?.Query?.WhereClause?.GetObjectName4()
                                          .StartsWith(StringResolver.GetString(-322521094)) == true,
            CreateFunctionStatement function => function.ReturnType?.GetDataType() != DataType.Table ||
                                                function.ExecuteAs != null,
            ExpressionPairNode => true,
            WrappedExpressionNode wrapped => wrapped.Inner9.Name.EqInsensitiveAnyOf(
                StringResolver.GetString(-322551291), StringResolver.GetString(-322551748)),
            FullTextSearchNode => true,
            _ => false
        };
    }

    /// <summary>
    /// Combines the tests of the name-node DetectUnsupportedDmvs overload with the XML context
    /// check, so every name that detector or DetectUnsupportedHintOptions reports also passes the
    /// filter. The "is X or Y" pattern binds to the Info type alone.
    /// </summary>
    private static bool IsUnsupportedName(FullyQualifiedNameNode name)
    {
        return !name.HasSchema() && _supportedUnsupportedFunctions.Contains(name.AsString) ||
               _supportedUnsupportedDateTypes.Contains(name.GetObjectName4()) ||
               name.Info?.Type is ContextType.XmlMethod or ContextType.XmlNodes;
    }
}
