/*
 * Binds a parsed SQL expression tree. BindNode dispatches each node on its runtime type to a small
 * per-node method, and that method recurses into the node's children. Name-like children are
 * passed to BindNameReference, BindIdentifier, BindFunctionCall or BindDataType. Names are looked
 * up in the current Scope first, then in each parent scope outward, and finally in the default
 * schema. Results are recorded as ContextInfo objects or through DefineReference. Names that match
 * nothing or match too many candidates are logged rather than thrown, so one bad name does not
 * stop the rest of the tree from binding.
 */
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;
using Util;
using Util.Extensions;

namespace Parser.TSQL.Sybase.Binding;

public partial class SybaseBinder : BaseBinder
{
    /// <summary>
    /// Central dispatcher for every expression kind. The cases are tested in order and the first
    /// matching pattern wins, so a node matching several types goes to the earliest case. A node
    /// whose type has no case is ignored without any error.
    /// </summary>
    private void BindNode(SqlExpression node)
    {
        switch (node)
        {
            // A null child is common because optional parts of a node are left null, so every
            // recursive call may pass one in.
            case null:
                return;

            case FullyQualifiedNameNode name:
                BindNameReference(name);
                break;

            case SimpleName simpleName:
                BindIdentifier(simpleName);
                break;

            case QueryExpressionNode query:
                BindQueryBlock(query, false);
                break;

            // Delegating and wrapper nodes add nothing to bind themselves, so binding goes
            // straight to their inner expression.
            case DelegatingExpression delegating:
                BindNode(delegating.Inner6);
                break;

            case BinaryPredicateNode predicate:
                BindRangeTarget(predicate);
                break;

            case TernaryExpression ternary:
                BindCursorDeclaration(ternary);
                break;

            case NegatableConditionNode condition:
                BindSetVariable(condition);
                break;

            case NotExpression2 notExpression:
                BindDoBlock(notExpression);
                break;

            case ClauseListNode clauseList:
                BindFromClause(clauseList);
                break;

            case BinaryExpression2 binary:
                BindCaseWhen(binary);
                break;

            case UnaryExpression3 unary:
                BindCheckConstraint(unary);
                break;

            case QuantifiedComparison quantified:
                BindDefaultConstraint(quantified);
                break;

            case WrapperNode10 wrapper:
                BindNode(wrapper.Inner5);
                break;

            case WrappedNode2 wrapped:
                BindGoStatement(wrapped);
                break;

            case ClauseListNode4 clauseList4:
                BindMergeStatement(clauseList4);
                break;

            case CaseExpression2 caseExpression:
                BindInsertStatement(caseExpression);
                break;

            case ExtendedStatement extended:
                BindProcedureCall(extended);
                break;

            // Only calls that carry a name are bound as function calls; a QueryOptionsNode with a
            // null Name is skipped, children included.
            case QueryOptionsNode call:
                if (call.Name != null)
                    BindFunctionCall(call);
                break;

            case TypedPairNode typedPair:
                BindOrExpression(typedPair);
                break;

            case ParenthesizedNode5 parenthesized5:
                BindAliasItem(parenthesized5);
                break;

            case ChildFiveNode childFive:
                BindToRange(childFive);
                break;

            case IndexDefinition2 index:
                BindAddClause(index);
                break;

            case ContainsPredicate contains:
                BindAndClause(contains);
                break;

            case PredicateExpression predicateExpression:
                BindArrayAccess(predicateExpression);
                break;

            case SingleChildNode4 singleChild:
                BindReturnStatement(singleChild);
                break;

            case PlaceholderNode7 placeholder:
                BindExecuteArgument(placeholder);
                break;

            case ComparisonNode2 comparison:
                BindAssignmentTarget(comparison);
                break;

            case TableOptionsNode3 tableOptions:
                BindIntoClause(tableOptions);
                break;

            case FreeTextFunctionNode freeText:
                BindLetClause(freeText);
                break;

            case SingleOperandNode singleOperand:
                BindCastTarget(singleOperand);
                break;

            case IdentityFunction2 identity:
                BindNewExpression(identity);
                break;

            case ChildQuadNode childQuad:
                BindNotExpression(childQuad);
                break;

            case ColumnDefinitionNode5 columnDefinition:
                BindOperatorPair(columnDefinition);
                break;

            case ScopedBlock scopedBlock:
                BindOffsetClause(scopedBlock);
                break;

            case BinaryTypedNode binaryTyped:
                BindOutputClause(binaryTyped);
                break;

            case WrappedOperandNode wrappedOperand:
                BindReferenceArgument(wrappedOperand);
                break;

            case HeadMiddleTailNode headMiddleTail:
                BindSetItem(headMiddleTail);
                break;

            case PercentileFunction percentile:
                BindSqlStatement(percentile);
                break;

            case ApproxPercentileFunction approxPercentile:
                BindTryBlock(approxPercentile);
                break;

            case ParenthesizedNode2 parenthesized2:
                BindVariableReference(parenthesized2);
                break;

            case AstLeafNode leaf:
                BindArgumentList(leaf);
                break;

            case BinaryOperatorNode binaryOperator:
                BindBaseReference(binaryOperator);
                break;

            case AliasedNode aliased:
                BindSimpleReference(aliased);
                break;

            case HeadBodyNode headBody:
                BindTypeDeclaration(headBody);
                break;

            case TryConvertFunction tryConvert:
                BindTypedValue(tryConvert);
                break;

            case JoinClause joinClause:
                BindNameTarget(joinClause);
                break;

            case WrappedNode5 wrapped5:
                BindParentReference(wrapped5);
                break;

            case ExpressionPairNode expressionPair:
                BindDefaultValue(expressionPair);
                break;

            // Literal and leaf kinds hold no names, so they end binding at once.
            case QuotedStringLiteral:
            case NumericLiteral:
            case NamedNode3:
            case RealLiteral2:
            case NamedLiteral:
            case EmptyTypedNode:
                return;

            // The inner node is registered as a built-in function context without any lookup.
            case WrappedExpressionNode wrappedExpression:
                CreateNameContext(wrappedExpression);
                break;

            case BinaryConditionNode binaryCondition:
                BindRangeClause(binaryCondition);
                break;

            case TrimExpressionNode trim:
                BindColumnPair(trim);
                break;

            case SubqueryStatement subquery:
                BindWrappedFunction(subquery);
                break;

            case FlaggedPairNode2 flaggedPair:
                BindPairOfNodes(flaggedPair);
                break;

            case SimpleNode:
                return;

            // Only the LeftOperand is bound, and it is treated as a function call; when it is null
            // nothing is bound.
            case OdbcExpressionNode odbc:
                if (odbc.LeftOperand != null)
                    BindFunctionCall(odbc.LeftOperand);
                break;
        }
    }

    /// <summary>
    /// Binds both halves of the pair in order; either may be null, since BindNode returns on null.
    /// </summary>
    private void BindPairOfNodes(FlaggedPairNode2 node)
    {
        BindNode(node.First);
        BindNode(node.Second);
    }

    private void BindWrappedFunction(SubqueryStatement node)
    {
        BindFunctionCall(node.Subquery);
    }

    private void BindColumnPair(TrimExpressionNode node)
    {
        BindNode(node.TrimCharacters);
        BindNode(node.TrimSource);
    }

    /// <summary>
    /// Binds both sides and then the operator list. The operator may be null, and BindTableHints
    /// guards against that.
    /// </summary>
    private void BindRangeClause(BinaryConditionNode node)
    {
        BindNode(node.Left);
        BindNode(node.Right);
        BindTableHints(node.Operator);
    }

    /// <summary>
    /// Null-safe wrapper that binds every item of the list through BindNode.
    /// </summary>
    private void BindTableHints(FlaggedListNode node)
    {
        if (node == null)
            return;

        BindNodes(node.Items);
    }

    /// <summary>
    /// Creates the context and discards the variable. Any effect comes from the ContextInfo
    /// constructor, since nothing else is done here.
    /// </summary>
    private static void CreateNameContext(WrappedExpressionNode node)
    {
        new ContextInfo(node.Inner9, ResolvedKind.BuiltInFunction, ContextType.Function, null);
    }

    /// <summary>
    /// Tries BindSynonymReference first. If that yields null and the first name is still
    /// unresolved, the name gets an unresolved Reference context of kind TableSource, so it is
    /// marked rather than logged as unknown. The second part is bound in either case.
    /// </summary>
    private void BindDefaultValue(ExpressionPairNode node)
    {
        if (BindSynonymReference(node.First, node) == null)
        {
            if (node.First != null && !node.First.IsResolved)
            {
                new ContextInfo(node.First, ResolvedKind.Reference, ContextType.TableSource, null);
            }
        }

        BindSelectItems(node.Second);
    }

    private void BindReturnStatement(SingleChildNode4 node)
    {
        BindObjectName(node.Child);
    }

    private void BindExecuteArgument(PlaceholderNode7 node)
    {
        BindObjectName(node.Body);
    }

    /// <summary>
    /// The right side is bound before the left FourPartNode.
    /// </summary>
    private void BindAssignmentTarget(ComparisonNode2 node)
    {
        BindNode(node.Right);
        BindObjectName(node.Left);
    }

    private void BindCastTarget(SingleOperandNode node)
    {
        BindNode(node.Operand);
    }

    private void BindNotExpression(ChildQuadNode node)
    {
        BindNode(node.FirstChild);
        BindObjectName(node.SecondChild);
    }

    private void BindOperatorPair(ColumnDefinitionNode5 node)
    {
        BindNode(node.DataType);
        BindObjectName(node.ColumnName);
    }

    private void BindOffsetClause(ScopedBlock node)
    {
        BindNode(node.Condition);
        BindObjectName(node.Body);
    }

    private void BindReferenceArgument(WrappedOperandNode node)
    {
        BindObjectName(node.Body);
    }

    /// <summary>
    /// Binds the header, then binds every entry as a function call. The entries are bound directly,
    /// so this skips the null-Name check that BindNode applies to a QueryOptionsNode.
    /// </summary>
    private void BindFromClause(ClauseListNode node)
    {
        BindNode(node.Header);
        foreach (QueryOptionsNode entry in node.Entries)
            BindFunctionCall(entry);
    }

    private void BindSetItem(HeadMiddleTailNode node)
    {
        BindNode(node.Head);
    }

    private void BindVariableReference(ParenthesizedNode2 node)
    {
        BindObjectName(node.Inner3);
    }

    private void BindArgumentList(AstLeafNode node)
    {
        BindObjectName(node.Body);
    }

    private void BindNameTarget(JoinClause node)
    {
        BindNode(node.Source);
    }

    /// <summary>
    /// The left part is marked as a built-in function with no lookup at all. Only the right part
    /// and the modifier go through normal binding.
    /// </summary>
    private void BindProcedureCall(ExtendedStatement node)
    {
        new ContextInfo(node.Left, ResolvedKind.BuiltInFunction, ContextType.Function, null);
        BindNode(node.Right);
        BindObjectName(node.Modifier);
    }

    private void BindSimpleReference(AliasedNode node)
    {
        BindObjectName(node.Body);
    }

    /// <summary>
    /// Value, order constraint and partition list are bound independently; none depends on the
    /// others being bound first.
    /// </summary>
    private void BindSqlStatement(PercentileFunction node)
    {
        BindNode(node.Value);
        BindTypeSpec(node.Order);
        BindExpressionList(node.Partition);
    }

    private void BindTryBlock(ApproxPercentileFunction node)
    {
        BindNode(node.Percentile);
        BindSelectItems(node.Order);
    }

    private void BindTypeDeclaration(HeadBodyNode node)
    {
        BindNode(node.Head);
        BindDataTypeNode(node.Body);
    }

    /// <summary>
    /// The table name is resolved first, then the three bounds, and then each item through
    /// BindParameter.
    /// </summary>
    private void BindIntoClause(TableOptionsNode3 node)
    {
        BindNameReference(node.Table);
        BindNode(node.FirstBound);
        BindNode(node.SecondBound);
        BindNode(node.ThirdBound);
        node.Items.ForEach(BindParameter);
    }

    /// <summary>
    /// Index columns go through the BindSelectItem overload with ContextType.Parameter, not the
    /// plain select-item binding.
    /// </summary>
    private void BindAddClause(IndexDefinition2 node)
    {
        BindNameReference(node.Owner);
        BindNode(node.Filegroup);
        BindNode(node.PartitionScheme);
        BindNode(node.Compression);
        node.IndexColumns.ForEach(column => BindSelectItem(column, ContextType.Parameter));
    }

    /// <summary>
    /// The search columns are bound as a plain identifier and each argument as a full name
    /// reference, before the two operands.
    /// </summary>
    private void BindAndClause(ContainsPredicate node)
    {
        BindIdentifier(node.SearchColumns);
        foreach (FullyQualifiedNameNode argument in node.Arguments)
            BindNameReference(argument);

        BindNode(node.FirstOperand);
        BindNode(node.SecondOperand);
    }

    private void BindLetClause(FreeTextFunctionNode node)
    {
        foreach (FullyQualifiedNameNode item in node.Items)
            BindNameReference(item);

        BindNode(node.Primary);
        BindNode(node.Secondary);
    }

    /// <summary>
    /// Expression children and identifier children are interleaved in the order First, Third,
    /// Second, Fourth, Fifth.
    /// </summary>
    private void BindToRange(ChildFiveNode node)
    {
        BindNode(node.First);
        BindIdentifier(node.Third);
        BindNode(node.Second);
        BindIdentifier(node.Fourth);
        BindNode(node.Fifth);
    }

    private void BindTypedValue(TryConvertFunction node)
    {
        BindNode(node.Left);
        BindDataTypeNode(node.Source);
    }

    private void BindNewExpression(IdentityFunction2 node)
    {
        BindNode(node.First);
        BindNode(node.Second);
        BindDataTypeNode(node.Operand);
    }

    private void BindOrExpression(TypedPairNode node)
    {
        BindNode(node.Key);
        BindDataTypeNode(node.Value);
    }

    private void BindAliasItem(ParenthesizedNode5 node)
    {
        BindNode(node.Inner8);
    }

    private void BindOutputClause(BinaryTypedNode node)
    {
        BindNode(node.LeftTyped);
        BindNode(node.RightTyped);
    }

    private void BindBaseReference(BinaryOperatorNode node)
    {
        BindNode(node.LeftOperand);
        BindNode(node.RightOperand);
    }

    /// <summary>
    /// Resolves an unqualified name against the columns of the object that owns the enclosing
    /// CreateTriggerStatement. Example: a bare name c inside a trigger whose Owner resolves to an
    /// object with item c becomes a TriggerColumnReference pointing at that item. A name with a
    /// schema, a node outside any trigger, or a name the owner lacks is left unbound and is not
    /// logged.
    /// </summary>
    private void BindParentReference(WrappedNode5 node)
    {
        if (node.Inner7.HasSchema())
            return;

        var trigger = node.FindParentOfType<CreateTriggerStatement>();
        if (trigger == null)
            return;

        var column = FindObjectByName(trigger.Owner)?.FindItem(node.Inner7.GetObjectName4());
        if (column == null)
            return;

        var reference = new ContextInfo(node.Inner7, ResolvedKind.TriggerColumnReference, ContextType.TriggerColumn, null);
        reference.MakeReferenceTo(column);
    }

    /// <summary>
    /// The selector is bound as a data type; the when value and the optional else value are bound
    /// as expressions.
    /// </summary>
    private void BindArrayAccess(PredicateExpression node)
    {
        BindDataTypeNode(node.Selector);
        BindNode(node.WhenValue);

        if (node.ElseValue != null)
            BindNode(node.ElseValue);
    }

    private void BindDoBlock(NotExpression2 node)
    {
        BindNode(node.Operand);
    }

    private void BindTypeSpec(ConstraintEntry node)
    {
        BindNode(node.Constraint);
    }

    private void BindGoStatement(WrappedNode2 node)
    {
        BindQueryBlock(node.Inner2, false);
    }

    /// <summary>
    /// Null-safe. The Source list and the Condition assignments are each bound only when present.
    /// </summary>
    private void BindObjectName(FourPartNode node)
    {
        if (node == null)
            return;

        if (node.Source != null)
            BindExpressionList(node.Source);
        if (node.Condition != null)
            BindSelectItems(node.Condition);
    }

    private void BindSelectItems(SetClauseNode2 node)
    {
        if (node != null)
            node.Assignments.ForEach(BindSelectItem);
    }

    /// <summary>
    /// The clause expression is bound before the item's name, so the name is looked up after any
    /// names inside the clause.
    /// </summary>
    private void BindSelectItem(OptionalClause2 node)
    {
        BindNode(node.Clause);
        BindIdentifier(node.Name);
    }

    private void BindExpressionList(ExpressionList2 node)
    {
        if (node == null) return;

        foreach (var item in node.Items)
            BindNode(item);
    }

    private void BindNameReferences(IEnumerable<FullyQualifiedNameNode> l)
    {
        l.ForEach(BindNameReference);
    }

    private void BindIdentifiers(IEnumerable<SimpleName> l)
    {
        l.ForEach(BindIdentifier);
    }

    private void BindNodes(IEnumerable<SqlExpression> l)
    {
        l.ForEach(BindNode);
    }

    /// <summary>
    /// Resolution order for a possibly qualified name: already resolved or null nodes are skipped,
    /// then the built-in column rule, then either the qualified path or the unqualified scope walk.
    /// Every branch either records a resolution or logs the name as unknown, except when
    /// LogMissingAutomaticallyQualifiedColumn reports that it handled the name.
    /// </summary>
    private void BindNameReference(FullyQualifiedNameNode node)
    {
        if (node == null || node.IsResolved)
            return;

        if (TryBindBuiltInColumn(node))
            return;

        // Qualified path. An exact match of the full name is accepted whatever its type. A match
        // on the last part alone, ignoring the qualifier, is accepted only when it is a
        // TableSource. Anything else falls through to BindQualifiedColumn.
        if (node.HasSchema())
        {
            var c = FindInfo(node.FullName2);
            if (c != null)
            {
                node.AssignInfo(c);
                return;
            }

            c = FindInfoIgnoringParent(node.FullName2.Name);
            if(c != null && c.Type == ContextType.TableSource)
            {
                BaseBinder.DefineReference(node, c.Type, c.Construct, c);
                return;
            }

            if (TryBindBuiltInColumn(node))
                return;

            BindQualifiedColumn(node);
            return;
        }

        // Unqualified names in the antk set are taken as functions without parentheses before any
        // scope lookup, so such a name is never bound to a column of the same name.
        if (BindParameterlessFunction(node))
        {
            return;
        }

        // The loop body returns at once, so this acts as a single test of the innermost scope.
        // That scope is the only one searched with member lookup inside its declarations.
        var l = Scope;
        while (TryResolveInScope(node, l, true))
        {
            return;
        }

        // Outer scopes are searched from the nearest one outward. Their declarations must match
        // the name itself, because member lookup is off for them.
        while (l.Parent != null)
        {
            l = l.Parent;
            if (TryResolveInScope(node, l, false))
                return;
        }

        // Once the walk ends, l is the outermost scope, so the name is tried as an object in the
        // default schema before being reported.
        if (l.Parent == null)
        {
            var z = FindObject(node.FullName2.WithParent(DefaultSchema));
            if (z != null)
            {
                BaseBinder.DefineReference(node, z.Type, z.Construct, z);
                return;
            }

            if (LogMissingAutomaticallyQualifiedColumn(node))
                return;
        }

        LogUnknown(node.FullName2, node, InvalidReferenceType.Column);
    }

    /// <summary>
    /// Marks the name as a built-in column when it equals a fixed string and its direct parent is
    /// an AssignmentNode2, ExtendedStatement or FullTextSearchNode. The name is compared exactly,
    /// with no case folding, unlike the function check below.
    /// </summary>
    private static bool TryBindBuiltInColumn(FullyQualifiedNameNode node)
    {
        if (node.GetObjectName4() != StringResolver.GetString(-322505900))
            return false;

        var ppart = node.ParentNode;
        if (ppart is not AssignmentNode2 && ppart is not ExtendedStatement && ppart is not FullTextSearchNode)
            return false;

        new ContextInfo(node, ResolvedKind.BuiltInColumn, ContextType.Column, null);

        return true;
    }

    /// <summary>
    /// Collects every declaration in one scope that the name could mean. A declaration whose own
    /// name matches is a candidate. When member lookup is on, an item inside a declaration also
    /// counts, either when the name has no qualifier or when the declaration matches
    /// fqn.ShiftedRight(). That item still needs either a qualified reference or no requirement for
    /// qualification. Returns false only when nothing matched, so an ambiguous name stops the
    /// outward walk instead of binding to an outer scope.
    /// </summary>
    private bool TryResolveInScope(INameNode node, Scope scope, bool scanParentScopes)
    {
        var fqn = node.FullName2;
        var candidates = new List<ContextInfo>();
        foreach (var item in scope.Declarations) {
            if (item.Is(fqn, Engine)) {
                candidates.Add(item);
            }
            else if (!fqn.HasParent() || item.Is(fqn.ShiftedRight(), Engine)) {
                if (scanParentScopes) {
                    var c = item.FindItem(fqn.Name);
                    if (c != null) {
                        // An unqualified reference skips an item whose
                        // QualificationRequiredInReferences is true, so such a column is reached
                        // only through a qualified name.
                        if (!c.QualificationRequiredInReferences(true) || fqn.HasParent())
                            candidates.Add(c);
                    }
                }
            }
        }

        switch (candidates.Count) {
            case 0:
                return false;
            case 1:
                DefineReference(node, candidates[0].Type, Master, candidates[0]);
                return true;
            // With two or more candidates, only the first two are compared. If one of them
            // references the other, the one that holds the reference wins. For example, an alias
            // declared for a column beats the column it points to, so the same object found twice
            // is not reported as ambiguous.
            default:
                var alt1 = candidates[0];
                var alt2 = candidates[1];
                if (alt1.ReferenceTo == alt2) {
                    DefineReference(node, alt1.Type, Master, alt1);
                    return true;
                }
                if (alt2.ReferenceTo == alt1) {
                    DefineReference(node, alt2.Type, Master, alt2);
                    return true;
                }

                var elem = (AstNode)node;
                var r = PickPreferredCandidate(candidates, elem);
                if (r != null) {
                    DefineReference(node, r.Type, Master, r);
                    return true;
                }

                // Returning true after logging marks the name as handled, so the caller does not
                // go on to outer scopes or the default schema.
                LogAmbiguous(fqn, elem, InvalidReferenceType.Column, candidates);
                return true;
        }
    }

    /// <summary>
    /// Tie-break that applies only to exactly two candidates of different context types. Directly
    /// under an OptionalClause2, a ColumnAlias wins. Otherwise, when the closest enclosing
    /// WhereClause2 or Statement is a WhereClause2, a DataSetColumn wins. Example: a name in a
    /// WhereClause2 that matches both a column alias and a DataSetColumn binds to the
    /// DataSetColumn. Any other pair returns null and becomes an ambiguity.
    /// </summary>
    private static ContextInfo? PickPreferredCandidate(List<ContextInfo> candidates, AstNode node)
    {
        if (candidates.Count != 2) {
            return null;
        }

        var one = candidates[0];
        var two = candidates[1];
        if (one.Type == two.Type) {
            return null;
        }

        if (node.ParentNode is OptionalClause2 && one.Type == ContextType.ColumnAlias) {
            return one;
        }

        if (node.ParentNode is OptionalClause2 && two.Type == ContextType.ColumnAlias) {
            return two;
        }

        var s = node.FindClosestParentOfType<WhereClause2, Parser.TSQL.Base.Ast.Statement>();
        if (s is WhereClause2 && one.Type == ContextType.DataSetColumn) {
            return one;
        }

        if (s is WhereClause2 && two.Type == ContextType.DataSetColumn) {
            return two;
        }

        return null;
    }

    /// <summary>
    /// Handles a qualified name that no direct lookup found. The first part popped is looked up in
    /// the scope and the second as an item of what it finds, either directly or through that
    /// object's EndReference. Names with fewer than two parts, or with no match, are logged as
    /// unknown columns.
    /// </summary>
    private void BindQualifiedColumn(FullyQualifiedNameNode node)
    {
        var stack = node.FullName2.GetPartsStack();
        if (stack.Count > 1) {
            var schema = stack.Pop();
            var name = stack.Pop();
            var sch = Scope.Find(schema);
            var result = sch?.FindItem(name) ?? sch?.EndReference?.FindItem(name);
            if (result != null) {
                DefineReference(node, ContextType.Column, Master, result);
                if (stack.Count == 1) {
                    stack.Pop();
                }
                return;
            }
        }
        LogUnknown(node.FullName2, node, InvalidReferenceType.Column);
    }

    /// <summary>
    /// Single-part lookup. A declaration found in the scope by name is bound at once, with
    /// ContextType.Unknown. Otherwise the same innermost-then-outer walk as for full names runs.
    /// There is no default-schema step, so a miss goes straight to LogUnknown.
    /// </summary>
    private void BindIdentifier(SimpleName node)
    {
        if (node == null) return;

        var c = Scope.Find(node.Name);
        if (c != null)
        {
            DefineReference(node, ContextType.Unknown, Master, c);
            return;
        }

        var l = Scope;
        while (TryResolveInScope(node, l, true))
        {
            return;
        }

        while (l.Parent != null)
        {
            l = l.Parent;
            if (TryResolveInScope(node, l, false))
                return;
        }

        // The log entry wraps the bare name in a FullyQualifiedName, because a SimpleName carries
        // no FullName of its own here.
        LogUnknown(new Meta.FullyQualifiedName(node.Name, false), node, InvalidReferenceType.Column);
    }

    /// <summary>
    /// Both item lists are bound before LeadItem, which is optional.
    /// </summary>
    private void BindMergeStatement(ClauseListNode4 node)
    {
        foreach (var item in node.Items)
            BindNode(item);

        foreach (var item in node.OtherItems)
            BindNode(item);

        if (node.LeadItem != null)
            BindNode(node.LeadItem);
    }

    /// <summary>
    /// Binds else, then every when, then every then, then the operand, so the binding order differs
    /// from the order in the source text.
    /// </summary>
    private void BindInsertStatement(CaseExpression2 node)
    {
        BindNode(node.ElseExpression);
        node.WhenExpressions.ForEach(BindNode);
        node.ThenExpressions.ForEach(BindNode);
        BindNode(node.OperandExpression);
    }

    /// <summary>
    /// Discards the result of BindDataType; callers that need the resolved type use BindDataType
    /// directly.
    /// </summary>
    private void BindDataTypeNode(DataTypeReference node)
    {
        BindDataType((DataTypeSpec)node);
    }

    /// <summary>
    /// Only user-defined and Xml types need resolving; every other data type returns null without
    /// touching the tree.
    /// </summary>
    private ContextInfo? BindDataType(DataTypeSpec node)
    {
        if (node == null) return null;

        switch (node.GetDataType())
        {
            case Parser.TSQL.Base.DataType.UserDefined:
            {
                var fqn = node.FirstName.FullName2;
                // An unqualified user type name is given the default schema when one exists. The
                // record with-expression builds a new name and leaves node.FirstName unchanged.
                if (!fqn.HasParent() && HasDefaultSchema)
                {
                    fqn = fqn.WithParent(DefaultSchema);
                }

                var s = FindObject(fqn);
                // The name is bound only when the object found is a Type. Otherwise an unresolved
                // name gets a placeholder Type context, so it is marked as a type reference
                // without a target. The value returned is whatever FindObject found, even when it
                // is not a Type.
                if (s != null && s.Type == ContextType.Type)
                {
                    DefineReference(node.FirstName, ContextType.Type, node, s);
                }
                else if (!node.FirstName.IsResolved)
                {
                    new ContextInfo(node.FirstName, ResolvedKind.Reference, ContextType.Type, null);
                }

                return s;
            }

            // For Xml the optional second name is resolved as an XML schema collection. A plain
            // Xml type without one falls through and returns null.
            case Parser.TSQL.Base.DataType.Xml:
            {
                var ncon = node.SecondName;
                if (ncon != null)
                {
                    ResolveNameAs(ncon, ResolvedKind.XmlSchemaCollection, ContextType.XmlNodes);
                    return null;
                }
                break;
            }
        }

        return null;
    }

    /// <summary>
    /// The table definition is bound before its columns, and the definition's result is returned.
    /// </summary>
    private ContextInfo? BindDeclaration(ColumnDefinitionNode2 node)
    {
        var result = BindTableDefinition(null, node);
        BindTableColumns(node);
        return result;
    }

    private void BindCaseWhen(BinaryExpression2 node)
    {
        BindNode(node.Left);
        BindNode(node.Right);
    }

    private void BindCheckConstraint(UnaryExpression3 node)
    {
        BindNode(node.Operand);
    }

    /// <summary>
    /// The operand is bound before the subquery, so names in the operand are resolved in the
    /// current scope and not inside the subquery's block.
    /// </summary>
    private void BindDefaultConstraint(QuantifiedComparison node)
    {
        BindNode(node.Operand);
        BindQueryBlock(node.Subquery, false);
    }

    /// <summary>
    /// Tries the special recognizers in order: BindKnownFunction, then BindBuiltInFunction. Either
    /// one claiming the call ends binding here. Otherwise an unresolved name is looked up as an
    /// object, and the arguments are bound whether or not the name was found.
    /// </summary>
    private void BindFunctionCall(QueryOptionsNode node)
    {
        if (BindKnownFunction(node))
            return;

        if (BindBuiltInFunction(node))
            return;

        if (!node.Name.IsResolved)
        {
            var target = FindObjectByName(node.Name);
            if (target != null)
                DefineReference(node.Name, ContextType.Function, node, target);
        }

        foreach (var argument in node.Options.Select(p => p.Operand))
            BindNode(argument);
    }

    private bool BindBuiltInFunction(QueryOptionsNode node)
    {
        // The case-insensitive match comes from upper-casing the name before comparing it with a
        // fixed string. The name must already carry Info, because only its kind is changed.
        if (node.Name.GetObjectName4().ToUpperInvariant() != StringResolver.GetString(-322441939))
            return false;

        node.Name.Info.AssignKind(ResolvedKind.BuiltInFunction);

        foreach (var argument in node.Options.Select(p => p.Operand))
            BindNode(argument);

        return true;
    }

    /// <summary>
    /// Requires the upper-cased full name to be in antm and the name to be resolved already, since
    /// it only changes the kind on the existing Info. Arguments are then bound through
    /// BindBuiltInArgument.
    /// </summary>
    private bool BindBuiltInProcedure(ExecuteAsStatement node)
    {
        var n = $"{node.Options.FullName2}".ToUpperInvariant();
        if (!BaseTSqlSemanticEngine.antm.Contains(n))
            return false;

        if (!node.Options.IsResolved)
            return false;

        node.Options.Info.AssignKind(ResolvedKind.BuiltInProcedure);
        node.Arguments.ForEach(BindBuiltInArgument);
        return true;
    }

    /// <summary>
    /// Case-insensitive comparison of the text with one fixed string.
    /// </summary>
    private static bool IsSpelledName(string text)
    {
        return ExtensionsMethods.EqInsensitive(text, StringResolver.GetString(-322667982).AsSpan());
    }

    /// <summary>
    /// Each recognizer is tried in turn, and the first that claims the node wins. Only an
    /// unqualified name found in antl falls back to a built-in function context. In that case each
    /// option operand is also bound.
    /// </summary>
    private bool BindKnownFunction(QueryOptionsNode node)
    {
        if (ResolveIdentifier(node))
            return true;

        if (TryResolveTypeName(node))
            return true;

        if (TryResolveColumnReference(node))
            return true;

        if (TryBindConstructedName(this, node))
            return true;

        if (node.Name.HasSchema() || !BaseTSqlSemanticEngine.antl.Contains(node.Name.GetObjectName4()))
            return false;

        new ContextInfo(node.Name, ResolvedKind.BuiltInFunction, ContextType.Function, node);
        node.Options.Select(p => p.Operand).ForEach(BindNode);
        return true;
    }

    /// <summary>
    /// Only unqualified names can be parameterless built-ins. A match is resolved in place on the
    /// node, with no scope lookup.
    /// </summary>
    private bool BindParameterlessFunction(FullyQualifiedNameNode node)
    {
        if (node.HasSchema())
            return false;

        if (!BaseTSqlSemanticEngine.antk.Contains(node.GetObjectName4()))
            return false;

        node.ResolveObject(ResolvedKind.BuiltInParameterlessFunction, ContextType.Function);
        return true;
    }

    /// <summary>
    /// The operator block is optional. When present it is bound as a query block between the left
    /// expression and the operands.
    /// </summary>
    private void BindSetVariable(NegatableConditionNode node)
    {
        BindNode(node.Left);

        if (node.Operator != null)
            BindQueryBlock(node.Operator, false);

        foreach (var operand in node.Operands)
            BindNode(operand);
    }

    private void BindCursorDeclaration(TernaryExpression node)
    {
        BindNode(node.Condition);
        BindNode(node.ThenBranch);
        BindNode(node.ElseBranch);
    }

    private void BindRangeTarget(BinaryPredicateNode node)
    {
        BindNode(node.LeftOperand);
        BindNode(node.RightOperand);
    }

    /// <summary>
    /// Null-safe; each table source is bound in list order.
    /// </summary>
    private void BindJoinList(TableSourceList node)
    {
        if (node == null) return;

        foreach (TableSourceNode source in node.TableSources)
            BindTableSource(source);
    }

    /// <summary>
    /// Both sides are always bound, left before right. Only the four join kinds in the second group
    /// also bind node.Target. Any join kind not listed throws ArgumentOutOfRangeException, so a new
    /// TableJoinType value needs a case here.
    /// </summary>
    private void BindJoin(ContextMergeNode node)
    {
        switch (node.Modifier.GetJoinType()) {
            case TableJoinType.CrossApply:
            case TableJoinType.CrossJoin:
            case TableJoinType.OuterApply:
                BindTableSource(node.Left);
                BindTableSource(node.Right);
                return;
            case TableJoinType.FullOuterJoin:
            case TableJoinType.InnerJoin:
            case TableJoinType.LeftOuterJoin:
            case TableJoinType.RightOuterJoin:
                BindTableSource(node.Left);
                BindTableSource(node.Right);
                BindNode(node.Target);
                return;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }
}
