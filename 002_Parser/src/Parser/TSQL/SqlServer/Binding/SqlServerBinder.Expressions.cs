/*
 * Walks SQL expression nodes and links each name in them to a declaration. BindNode picks a
 * handler by the node's runtime type, and most handlers call BindNode again on their children, so
 * recursion covers a whole expression tree. Column and simple names are resolved in ResolveColumn
 * and ResolveSimpleName. These try special built-in names first, then the current Scope and its
 * parents through TryResolveInScope, then database objects under DefaultSchema, and they log
 * unknown or ambiguous references when nothing fits. Everything here reads the binder's shared
 * Scope, Master, DefaultSchema and Engine, so Scope must hold the declarations visible at the node
 * being bound.
 */
#nullable disable

using System.Runtime.CompilerServices;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util;
using Util.Extensions;
using ContextType = Parser.Base.ContextType;
using ContextInfo = Parser.Base.Binding.ContextInfo;
using ResolvedKind = Parser.Base.ResolvedKind;

namespace Parser.TSQL.SqlServer.Binding;

public partial class SqlServerBinder : BaseBinder
{
	/// <summary>
	/// A null node skips the switch, and the collation step at the end also does nothing for it, so
	/// callers may pass optional children without checking them first.
	/// </summary>
	private void BindNode(SqlExpression a)
	{
		if (a != null)
			switch (a)
			{
				case FullyQualifiedNameNode name:
				{
					ResolveColumn(name);
					break;
				}
				case SimpleName fdfOrInLineSrsIdlFilepath:
				{
					ResolveSimpleName(fdfOrInLineSrsIdlFilepath);
					break;
				}
				case QueryExpressionNode fQNChild:
				{
					BindQueryExpression(fQNChild, false);
					break;
				}
				case DelegatingExpression dataType:
				{
					BindNode(dataType.Inner6);
					break;
				}
				case BinaryPredicateNode intervalPrecisionChild:
				{
					BindPairExpression(intervalPrecisionChild);
					break;
				}
				case TernaryExpression winClause:
				{
					BindBetweenExpression(winClause);
					break;
				}
				case NegatableConditionNode where:
				{
					BindCaseExpression(where);
					break;
				}
				case NotExpression2 exceptExpression:
				{
					BindSubquery(exceptExpression);
					break;
				}
				case ClauseListNode caseExpression:
				{
					BindInListItems(caseExpression);
					break;
				}
				case BinaryExpression2 orderByElement:
				{
					BindLikeExpression(orderByElement);
					break;
				}
				case UnaryExpression3 offsetTSqlToken:
				{
					BindIsNull(offsetTSqlToken);
					break;
				}
				case QuantifiedComparison includeIndexesClause:
				{
					BindExistsExpression(includeIndexesClause);
					break;
				}
				case WrapperNode10 partitionReferencePart:
				{
					BindNode(partitionReferencePart.Inner5);
					break;
				}
				case WrappedNode2 tsqlCreateFunctionStatement:
				{
					BindDeclaredSource(tsqlCreateFunctionStatement);
					break;
				}
				case ClauseListNode4 principleRef:
				{
					BindWhenClauses(principleRef);
					break;
				}
				case CaseExpression2 andedPermission:
				{
					BindIifExpression(andedPermission);
					break;
				}
				case ExtendedStatement exec:
				{
					BindCallStatement(exec);
					break;
				}
				case QueryOptionsNode audAndPart:
				{
					// A QueryOptionsNode without a Name is skipped entirely, including its
					// options, because BindFunctionCall reads Name before anything else.
					if (audAndPart.Name != null)
						BindFunctionCall(audAndPart);
					break;
				}
				case TypedPairNode granteeClause:
				{
					BindConstraint(granteeClause);
					break;
				}
				case ParenthesizedNode5 columnHint:
				{
					BindOptionItem(columnHint);
					break;
				}
				case ChildFiveNode tsqlPercent:
				{
					BindTriggerCondition(tsqlPercent);
					break;
				}
				case IndexDefinition2 createPreviewFeatureStatement:
				{
					BindParameterList(createPreviewFeatureStatement);
					break;
				}
				case ContainsPredicate exportAsciiFileClause:
				{
					BindCreateBlock(exportAsciiFileClause);
					break;
				}
				case PredicateExpression partitionClause:
				{
					BindRowConstructor(partitionClause);
					break;
				}
				case SingleChildNode4 forOption:
				{
					BindTableHintSource(forOption);
					break;
				}
				case PlaceholderNode7 fQNChildAlt:
				{
					BindTableSourceHint(fQNChildAlt);
					break;
				}
				case ComparisonNode2 rangeValuesAnonymousObject:
				{
					BindFieldAccess(rangeValuesAnonymousObject);
					break;
				}
				case TableOptionsNode3 intervalOrCeilingFunction:
				{
					BindInsertValues(intervalOrCeilingFunction);
					break;
				}
				case FreeTextFunctionNode letLetStatementItem:
				{
					BindDeclareVariables(letLetStatementItem);
					break;
				}
				case SingleOperandNode columnSet:
				{
					BindOrderItem(columnSet);
					break;
				}
				case IdentityFunction2 newExpression:
				{
					BindIndexDefinition(newExpression);
					break;
				}
				case ChildQuadNode notForReplication:
				{
					BindNegatedCondition(notForReplication);
					break;
				}
				case ColumnDefinitionNode5 openRowsetSchemaPath:
				{
					BindComparison(openRowsetSchemaPath);
					break;
				}
				case ScopedBlock createIndexWithClause:
				{
					BindLikeOperands(createIndexWithClause);
					break;
				}
				case BinaryTypedNode outputIntoColumn:
				{
					BindRangeBounds(outputIntoColumn);
					break;
				}
				case WrappedOperandNode setOfQNs:
				{
					BindTableHintReference(setOfQNs);
					break;
				}
				case HeadMiddleTailNode setRowcount:
				{
					BindCollateExpression(setRowcount);
					break;
				}
				case PercentileFunction tsqlStatement:
				{
					BindColumnDefinition(tsqlStatement);
					break;
				}
				case ApproxPercentileNode tryCatchClause:
				{
					BindDeclareItem(tryCatchClause);
					break;
				}
				case ParenthesizedNode2 variableDeclaration:
				{
					BindVariableDeclaration(variableDeclaration);
					break;
				}
				case AstLeafNode funcCallExpression:
				{
					BindArgumentList(funcCallExpression);
					break;
				}
				case BinaryOperatorNode basedClause:
				{
					BindDefaultOption(basedClause);
					break;
				}
				case AliasedNode goTo:
				{
					BindCursorReference(goTo);
					break;
				}
				case HeadBodyNode execDynamicSqlStatement:
				{
					BindTypedDefault(execDynamicSqlStatement);
					break;
				}
				case TryConvertFunction backupLogStatementItem:
				{
					BindFunctionReturn(backupLogStatementItem);
					break;
				}
				case JoinClause andExpression:
				{
					BindTypeCast(andExpression);
					break;
				}
				case WrappedNode5 aliasExpression:
				{
					ResolveBoundColumn(aliasExpression);
					break;
				}
				case ExpressionPairNode fromExtraArgument:
				{
					BindSourceAlias(fromExtraArgument);
					break;
				}
				// These literal and leaf node types carry no names, so nothing is bound for them;
				// the collation step after the switch still runs.
				case QuotedStringLiteral:
				case NumericLiteral:
				case NamedNode3:
				case RealLiteral2:
				case NamedLiteral:
				case EmptyTypedNode:
					break;
				case WrappedExpressionNode tableRef:
				{
					RegisterName(tableRef);
					break;
				}
				case BinaryConditionNode clrArgument:
				{
					BindTripleOperands(clrArgument);
					break;
				}
				case TrimExpressionNode groupSetTuple:
				{
					BindPairOperands(groupSetTuple);
					break;
				}
				case SubqueryStatement changeTrackingOption:
				{
					BindWrappedFunction(changeTrackingOption);
					break;
				}
				case FlaggedPairNode2 triggerExecOption:
				{
					BindPairAssignment(triggerExecOption);
					break;
				}
				case SimpleNode:
					break;
				case OdbcExpressionNode idOption:
				{
					// Only the left operand is bound, and it is handled as a function call.
					if (idOption.LeftOperand != null)
						BindFunctionCall(idOption.LeftOperand);
					break;
				}
			}

		// Runs after every case: any Inner part of the node is registered with the Collation kind
		// and context type. The null-conditional calls make this a no-op when a or its Inner is
		// null.
		a?.Inner?.RegisterContext(ResolvedKind.Collation, ContextType.Collation);
	}

	private void BindPairAssignment(FlaggedPairNode2 a)
	{
		BindNode(a.First);
		BindNode(a.Second);
	}

	private void BindWrappedFunction(SubqueryStatement a)
	{
		BindFunctionCall(a.Subquery);
	}

	private void BindPairOperands(TrimExpressionNode a)
	{
		BindNode(a.TrimCharacters);
		BindNode(a.TrimSource);
	}

	private void BindTripleOperands(BinaryConditionNode a)
	{
		BindNode(a.Left);
		BindNode(a.Right);
		BindDefaultValue(a.Operator);
	}

	private void BindDefaultValue(FlaggedListNode a)
	{
		// BindTripleOperands passes Operator straight through, so a null list has to be ignored
		// here.
		if (a == null) return;
		BindAllNodes(a.Items);
	}

	/// <summary>
	/// Builds a Function context for Inner9 without any lookup, so the name is labelled a function
	/// whether or not one is declared.
	/// </summary>
	private static void RegisterName(WrappedExpressionNode a)
	{
		new ContextInfo(
			a.Inner9,
			ResolvedKind.Function,
			ContextType.Function
		);
	}

	private void BindSourceAlias(ExpressionPairNode a)
	{
		// First is tried as an index reference. Only when that finds nothing, and First exists and
		// is still unresolved, does it get a Reference context of type DatabaseName. Second's
		// column list is bound either way.
		if (ResolveIndexReference(a.First, a) == null) if (a.First != null) if (!a.First.IsResolved) new ContextInfo(a.First, ResolvedKind.Reference, ContextType.DatabaseName);
		BindColumnList(a.Second);
	}

	private void BindTableHintSource(SingleChildNode4 a)
	{
		BindRelationSource(a.Child);
	}

	private void BindTableSourceHint(PlaceholderNode7 a)
	{
		BindRelationSource(a.Body);
	}

	private void BindFieldAccess(ComparisonNode2 a)
	{
		BindNode(a.Right);
		BindRelationSource(a.Left);
	}

	private void BindOrderItem(SingleOperandNode a)
	{
		BindNode(a.Operand);
	}

	private void BindNegatedCondition(ChildQuadNode a)
	{
		BindNode(a.FirstChild);
		BindRelationSource(a.SecondChild);
	}

	private void BindComparison(ColumnDefinitionNode5 a)
	{
		BindNode(a.DataType);
		BindRelationSource(a.ColumnName);
	}

	private void BindLikeOperands(ScopedBlock a)
	{
		BindNode(a.Condition);
		BindRelationSource(a.Body);
	}

	private void BindTableHintReference(WrappedOperandNode a)
	{
		BindRelationSource(a.Body);
	}

	private void BindInListItems(ClauseListNode a)
	{
		BindNode(a.Header);
		// Header is bound as an ordinary expression, but every entry is bound as a function call.
		foreach (var item in a.Entries) BindFunctionCall(item);
	}

	private void BindCollateExpression(HeadMiddleTailNode a)
	{
		BindNode(a.Head);
	}

	private void BindVariableDeclaration(ParenthesizedNode2 a)
	{
		BindRelationSource(a.Inner3);
	}

	private void BindArgumentList(AstLeafNode a)
	{
		BindRelationSource(a.Body);
	}

	private void BindTypeCast(JoinClause a)
	{
		BindNode(a.Source);
	}

	/// <summary>
	/// Left is labelled a function without lookup, Right is bound as an expression, and Modifier is
	/// bound as a relation source, which ignores null.
	/// </summary>
	private void BindCallStatement(ExtendedStatement a)
	{
		new ContextInfo(
			a.Left,
			ResolvedKind.Function,
			ContextType.Function
		);
		BindNode(a.Right);
		BindRelationSource(a.Modifier);
	}

	private void BindCursorReference(AliasedNode a)
	{
		BindRelationSource(a.Body);
	}

	private void BindColumnDefinition(PercentileFunction a)
	{
		BindNode(a.Value);
		BindSchemaOption(a.Order);
		BindParameterSet(a.Partition);
	}

	private void BindDeclareItem(ApproxPercentileNode a)
	{
		BindNode(a.Operand);
		BindColumnList(a.Option);
	}

	private void BindTypedDefault(HeadBodyNode a)
	{
		BindNode(a.Head);
		BindDataTypeReference(a.Body);
	}

	private void BindInsertValues(TableOptionsNode3 a)
	{
		ResolveColumn(a.Table);
		BindNode(a.FirstBound);
		BindNode(a.SecondBound);
		BindNode(a.ThirdBound);
		// Table is resolved as a column name, the three bounds are bound in order, and then each
		// item goes through BindParameterNode.
		a.Items.ForEach(BindParameterNode);
	}

	private void BindParameterList(IndexDefinition2 a)
	{
		ResolveColumn(a.Owner);
		BindNode(a.Filegroup);
		BindNode(a.PartitionScheme);
		BindNode(a.Compression);
		// Each index column is bound with ContextType.Parameter as its context type.
		a.IndexColumns.ForEach(b => BindAliasedColumn(b, ContextType.Parameter));
	}

	private void BindCreateBlock(ContainsPredicate a)
	{
		ResolveSimpleName(a.SearchColumns);
		foreach (var item in a.Arguments) ResolveColumn(item);
		BindNode(a.FirstOperand);
		BindNode(a.SecondOperand);
	}

	private void BindDeclareVariables(FreeTextFunctionNode a)
	{
		foreach (var item in a.Items) ResolveColumn(item);
		BindNode(a.Primary);
		BindNode(a.Secondary);
	}

	/// <summary>
	/// Third and Fourth are resolved as simple names and the others are bound as expressions,
	/// visited in the order First, Third, Second, Fourth, Fifth.
	/// </summary>
	private void BindTriggerCondition(ChildFiveNode a)
	{
		BindNode(a.First);
		ResolveSimpleName(a.Third);
		BindNode(a.Second);
		ResolveSimpleName(a.Fourth);
		BindNode(a.Fifth);
	}

	private void BindFunctionReturn(TryConvertFunction a)
	{
		BindNode(a.Left);
		BindDataTypeReference(a.Source);
	}

	private void BindIndexDefinition(IdentityFunction2 a)
	{
		BindNode(a.First);
		BindNode(a.Second);
		BindDataTypeReference(a.Operand);
	}

	private void BindConstraint(TypedPairNode a)
	{
		BindNode(a.Key);
		BindDataTypeReference(a.Value);
	}

	private void BindOptionItem(ParenthesizedNode5 a)
	{
		BindNode(a.Inner8);
	}

	private void BindRangeBounds(BinaryTypedNode a)
	{
		BindNode(a.LeftTyped);
		BindNode(a.RightTyped);
	}

	private void BindDefaultOption(BinaryOperatorNode a)
	{
		BindNode(a.LeftOperand);
		BindNode(a.RightOperand);
	}

	/// <summary>
	/// Handles only unqualified names inside a CreateTriggerStatement. The trigger's Owner is
	/// looked up as an object, the name is searched among its items, and on a hit a TableColumn
	/// context for Inner7 is made to reference that item. Every failed step returns silently, with
	/// nothing logged.
	/// </summary>
	private void ResolveBoundColumn(WrappedNode5 a)
	{
		if (a.Inner7.HasSchema()) return;
		var sel = a.FindParentOfType<CreateTriggerStatement>();
		if (sel == null) return;
		if (FindObjectByName(sel.Owner)?.FindItem(a.Inner7.GetObjectName4()) is not { } ai) return;
		var newInfo = new ContextInfo(a.Inner7, ResolvedKind.Column, ContextType.TableColumn);
		newInfo.MakeReferenceTo(ai);
	}

	private void BindRowConstructor(PredicateExpression a)
	{
		BindDataTypeReference(a.Selector);
		BindNode(a.WhenValue);
		if (a.ElseValue != null) BindNode(a.ElseValue);
	}

	private void BindSubquery(NotExpression2 a)
	{
		BindNode(a.Operand);
	}

	private void BindSchemaOption(ConstraintEntry a)
	{
		BindNode(a.Constraint);
	}

	private void BindDeclaredSource(WrappedNode2 a)
	{
		BindQueryExpression(a.Inner2, false);
	}

	/// <summary>
	/// Either part may be absent, and a null node is ignored.
	/// </summary>
	private void BindRelationSource(FourPartNode a)
	{
		if (a == null)
			return;

		if (a.Source != null)
			BindParameterSet(a.Source);

		if (a.Condition != null)
			BindColumnList(a.Condition);
	}

	private void BindColumnList(SetClauseNode2 a)
	{
		if (a != null) a.Assignments.ForEach(BindColumnItem);
	}

	private void BindColumnItem(OptionalClause2 a)
	{
		BindNode(a.Clause);
		ResolveSimpleName(a.Name);
	}

	private void BindParameterSet(ExpressionList2 a)
	{
		if (a == null)
			return;

		foreach (var item in a.Items) BindNode(item);
	}

	private void BindAllColumns(IEnumerable<FullyQualifiedNameNode> a)
	{
		a.ForEach(ResolveColumn);
	}

	private void BindAllNames(IEnumerable<SimpleName> a)
	{
		a.ForEach(ResolveSimpleName);
	}

	private void BindAllNodes(IEnumerable<SqlExpression> a)
	{
		a.ForEach(BindNode);
	}

	/// <summary>
	/// Each step below returns as soon as the name is resolved, so later, broader lookups run only
	/// when earlier ones fail. Null or already-resolved names are left untouched.
	/// </summary>
	private void ResolveColumn(FullyQualifiedNameNode a)
	{
		if (a == null || a.IsResolved) return;
		if (TryBindKeywordColumn(a)) return;
		// A qualified name tries an exact lookup of the full name first. It then looks up the last
		// part alone, accepted only when that finds a TableSource. Last comes a part-by-part walk
		// in ResolveQualifiedColumn, which logs an unknown column if it fails.
		if (a.HasSchema())
		{
			if (FindInfo(a.FullName2) is { } ab)
			{
				a.AssignInfo(ab);
				return;
			}

			if (FindInfoIgnoringParent(a.FullName2.Name) is { } gk)
			{
				if (gk.Type == ContextType.TableSource)
				{
					DefineReference(a, gk.Type, gk.Construct, gk);
					return;
				}
			}
			if (TryBindKeywordColumn(a)) return;
			ResolveQualifiedColumn(a);
			return;
		}

		// For unqualified names a built-in parameterless function wins over declarations. Next the
		// current scope is searched with item lookup enabled, then each parent scope with it
		// disabled, so members inside declared sources are found only from the innermost scope.
		if (BindParameterlessFunction(a)) return;
		var bb = Scope;
		if (TryResolveInScope(a, bb, true)) return;
		while (bb.Parent != null)
		{
			bb = bb.Parent;
			if (TryResolveInScope(a, bb, false)) return;
		}

		// As a last resort the name gets DefaultSchema as its parent and is looked up as a
		// database object. Failure is logged as an unknown column unless
		// LogMissingAutomaticallyQualifiedColumn returns true.
		if (FindObject(a.FullName2.WithParent(DefaultSchema)) is { } yg)
		{
			DefineReference(a, yg.Type, yg.Construct, yg);
			return;
		}
		if (LogMissingAutomaticallyQualifiedColumn(a)) return;
		LogUnknown(a.FullName2, a, InvalidReferenceType.Column);
	}

	/// <summary>
	/// Matches one reserved name only, and only under an AssignmentNode2, ExtendedStatement or
	/// FullTextSearchNode parent. Such a name becomes a PseudoColumn context without lookup.
	/// </summary>
	private static bool TryBindKeywordColumn(FullyQualifiedNameNode a)
	{
		if (a.GetObjectName4() != StringResolver.GetString(-322505900)) return false;
		if (a.ParentNode is not (AssignmentNode2 or ExtendedStatement or FullTextSearchNode)) return false;
		_ = new ContextInfo(a, ResolvedKind.PseudoColumn, ContextType.Column);
		return true;
	}

	/// <summary>
	/// Collects every declaration in b that matches, and returns false only when none does. A
	/// declaration matching the full name counts directly. When c is true, and either the name is
	/// unqualified or the declaration matches j.ShiftedRight(), the declaration's member named
	/// j.Name also counts. That member is skipped if it requires qualification and the name has
	/// none.
	/// </summary>
	private bool TryResolveInScope(INameNode a, Scope b, bool c)
	{
		var j = a.FullName2;
		var l = new List<ContextInfo>();
		foreach (var item in b.Declarations)
		{
			if (item.Is(j, Engine)) l.Add(item);
			else if (!j.HasParent() || item.Is(j.ShiftedRight(), Engine))
			{
				if (c)
				{
					if (item.FindItem(j.Name) is { } dx)
						if (!dx.QualificationRequiredInReferences(true) || j.HasParent())
							l.Add(dx);
				}
			}
		}

		// With one match the name binds to it. With two, where l[0].ReferenceTo is l[1], the name
		// binds to l[0], the entry pointing at the other. Only the first two matches are compared,
		// even when there are more.
		switch (l.Count)
		{
			case 0:
				return false;
			case 1:
				DefineReference(a, l[0].Type, Master, l[0]);
				return true;
			default:
				var isItem0 = l[0];
				var isItem1 = l[1];
				if (isItem0.ReferenceTo == isItem1)
				{
					DefineReference(a, isItem0.Type, Master, isItem0);
					return true;
				}

				if (isItem1.ReferenceTo == isItem0)
				{
					DefineReference(a, isItem1.Type, Master, isItem1);
					return true;
				}

				// The cast requires every INameNode passed here to also be an AstNode.
				var node = (AstNode)a;
				if (PickAmbiguousMatch(l, node) is { } ci)
				{
					DefineReference(a, ci.Type, Master, ci);
					return true;
				}

				// The ambiguity is logged but true is still returned, so callers stop searching
				// outer scopes and DefaultSchema.
				LogAmbiguous(j, node, InvalidReferenceType.Column, l);
				return true;
		}
	}

	/// <summary>
	/// Breaks a tie only between exactly two matches of different types. Under an OptionalClause2
	/// parent the ColumnAlias wins. When the closest WhereClause2-or-Statement ancestor is a
	/// WhereClause2, the DataSetColumn wins. Anything else returns null.
	/// </summary>
	private static ContextInfo? PickAmbiguousMatch(List<ContextInfo> a, AstNode b)
	{
		if (a.Count != 2) return null;
		var i0 = a[0];
		var i1 = a[1];
		if (i0.Type == i1.Type) return null;
		if (b.ParentNode is OptionalClause2 && i0.Type == ContextType.ColumnAlias) return i0;
		if (b.ParentNode is OptionalClause2 && i1.Type == ContextType.ColumnAlias) return i1;
		var n = b.FindClosestParentOfType<WhereClause2, Statement>();
		if (n is WhereClause2 && i0.Type == ContextType.DataSetColumn) return i0;
		if (n is WhereClause2 && i1.Type == ContextType.DataSetColumn) return i1;
		return null;
	}

	/// <summary>
	/// The first part popped is looked up in Scope as a declaration, and the second as its item, or
	/// as an item of its EndReference when the declaration itself has none. One-part names and
	/// failed lookups are logged as unknown columns.
	/// </summary>
	private void ResolveQualifiedColumn(FullyQualifiedNameNode a)
	{
		var f = a.FullName2.GetPartsStack();
		if (f.Count > 1)
		{
			var n = f.Pop();
			var sql = f.Pop();
			var x = Scope.Find(n);
			if ((x?.FindItem(sql) ?? x?.EndReference?.FindItem(sql)) is { } bnl)
			{
				DefineReference(a, ContextType.Column, Master, bnl);
				if (f.Count == 1) f.Pop();
				return;
			}
		}

		LogUnknown(a.FullName2, a, InvalidReferenceType.Column);
	}

	/// <summary>
	/// A direct Scope hit is recorded with ContextType.Unknown rather than the declaration's own
	/// type. Otherwise the same innermost-then-parents search as ResolveColumn runs, with no
	/// DefaultSchema fallback, and failure logs the bare name.
	/// </summary>
	private void ResolveSimpleName(SimpleName a)
	{
		if (a == null) return;
		if (Scope.Find(a.Name) is { } yg)
		{
			DefineReference(a, ContextType.Unknown, Master, yg);
			return;
		}

		var v = Scope;
		if (TryResolveInScope(a, v, true)) return;
		while (v.Parent != null)
		{
			v = v.Parent;
			if (TryResolveInScope(a, v, false)) return;
		}

		LogUnknown(new Meta.FullyQualifiedName(a.Name, false), a, InvalidReferenceType.Column);
	}

	private void BindWhenClauses(ClauseListNode4 a)
	{
		foreach (var item in a.Items) BindNode(item);
		foreach (var item in a.OtherItems) BindNode(item);
		if (a.LeadItem != null) BindNode(a.LeadItem);
	}

	private void BindIifExpression(CaseExpression2 a)
	{
		BindNode(a.ElseExpression);
		a.WhenExpressions.ForEach(BindNode);
		a.ThenExpressions.ForEach(BindNode);
		BindNode(a.OperandExpression);
	}

	private void BindDataTypeReference(DataTypeReference a)
	{
		ResolveDataType((DataTypeSpecifier)a);
	}

	/// <summary>
	/// Only user-defined and xml types have names to resolve. An unqualified user-defined type name
	/// takes DefaultSchema as parent when HasDefaultSchema is set. Only a found object whose Type
	/// is ContextType.Type becomes the reference; otherwise a still-unresolved name gets a Type
	/// reference context with no target.
	/// </summary>
	private ContextInfo? ResolveDataType(DataTypeSpecifier a)
	{
		if (a == null) return null;
		switch (a.GetDataType())
		{
			case DataType.UserDefined:
			{
				var fqn = a.TypeName.FullName2;
				if (!fqn.HasParent() && HasDefaultSchema) fqn = fqn.WithParent(DefaultSchema);
				var k = FindObject(fqn);
				if (k != null && k.Type == ContextType.Type) DefineReference(a.TypeName, ContextType.Type, a, k);
				else if (!a.TypeName.IsResolved) _ = new ContextInfo(a.TypeName, ResolvedKind.Reference, ContextType.Type);
				return k;
			}

			case DataType.Xml:
				if (a.Scale != null)
				{
					// For xml the Scale part is resolved as an XmlSchemaCollection name.
					ResolveNameAs(a.Scale, ResolvedKind.XmlSchemaCollection, ContextType.XmlNodes);
					return null;
				}

				break;
		}

		return null;
	}

	/// <summary>
	/// Binds the definition through the BindColumnDefinition overload taking a null first argument,
	/// then binds its items, and returns the context from the first call.
	/// </summary>
	private ContextInfo? ResolveScopedReference(ColumnDefinitionNode2 a)
	{
		var k = BindColumnDefinition(null, a);
		BindColumnDefinitionItems(a);
		return k;
	}

	private void BindLikeExpression(BinaryExpression2 a)
	{
		BindNode(a.Left);
		BindNode(a.Right);
	}

	private void BindIsNull(UnaryExpression3 a)
	{
		BindNode(a.Operand);
	}

	private void BindExistsExpression(QuantifiedComparison a)
	{
		BindNode(a.Operand);
		BindQueryExpression(a.Subquery, false);
	}

	/// <summary>
	/// If BindSpecialFunction or BindBuiltinFunctionCall returns true, nothing below runs.
	/// Otherwise an unresolved name is looked up as an object and bound as a Function, and the
	/// option operands are bound whether or not that lookup succeeds.
	/// </summary>
	private void BindFunctionCall(QueryOptionsNode a)
	{
		if (BindSpecialFunction(a)) return;
		if (BindBuiltinFunctionCall(a)) return;
		if (!a.Name.IsResolved)
		{
			if (FindObjectByName(a.Name) is { } ci)
			{
				DefineReference(a.Name, ContextType.Function, a, ci);
			}
		}

		foreach (var item in a.Options.Select(n => n.Operand))
		{
			BindNode(item);
		}
	}

	private bool BindBuiltinFunctionCall(QueryOptionsNode a)
	{
		// The name is upper-cased before comparison, so the match ignores case. Its existing Info
		// is then set to BuiltInFunction, which requires Name to already carry Info.
		if (a.Name.GetObjectName4().ToUpperInvariant() == StringResolver.GetString(-322441939)) a.Name.Info.AssignKind(ResolvedKind.BuiltInFunction);
		else return false;
		foreach (var item in a.Options.Select(static n => n.Operand))
		{
			BindNode(item);
		}

		return true;
	}

	private bool BindBuiltinProcedure(ExecuteAsStatement a)
	{
		// The whole name, upper-cased, must be listed in BaseTSqlSemanticEngine.antm and already
		// resolved. Only then does its kind become BuiltInProcedure, with each argument passed to
		// BindDeclareNode.
		var item = $"{a.Options.FullName2}".ToUpperInvariant();
		if (!BaseTSqlSemanticEngine.antm.Contains(item)) return false;
		if (!a.Options.IsResolved) return false;
		a.Options.Info.AssignKind(ResolvedKind.BuiltInProcedure);
		a.Arguments.ForEach(BindDeclareNode);
		return true;
	}

	private static bool IsKeywordText(string a) => a.EqInsensitive(StringResolver.GetString(-322667982).AsSpan());

	/// <summary>
	/// The four checks are tried in order, and the first that succeeds ends the call. After them, a
	/// schema-less name listed in BaseTSqlSemanticEngine.antl is labelled a function without lookup
	/// and its option operands are bound.
	/// </summary>
	private bool BindSpecialFunction(QueryOptionsNode a)
	{
		if (TryBindName(a)) return true;
		if (TryBindColumnFromScope(a)) return true;
		if (TryBindColumnReference(a)) return true;
		if (TryBindBracketedName(this, a)) return true;
		if (a.Name.HasSchema() || !BaseTSqlSemanticEngine.antl.Contains(a.Name.GetObjectName4())) return false;
		_ = new ContextInfo(a.Name, ResolvedKind.Function, ContextType.Function, a);
		a.Options.Select(static n => n.Operand!).ForEach(BindNode);
		return true;
	}

	/// <summary>
	/// Schema-less names listed in BaseTSqlSemanticEngine.antk resolve as built-in parameterless
	/// functions. ResolveColumn calls this before any scope search, so such a name never binds to a
	/// declared column of the same name.
	/// </summary>
	private bool BindParameterlessFunction(FullyQualifiedNameNode a)
	{
		if (a.HasSchema()) return false;
		if (!BaseTSqlSemanticEngine.antk.Contains(a.GetObjectName4())) return false;
		a.ResolveObject(ResolvedKind.BuiltInParameterlessFunction, ContextType.Function);
		return true;
	}

	private void BindCaseExpression(NegatableConditionNode a)
	{
		BindNode(a.Left);
		// Operator is optional here and is bound as a query expression, not as a plain node.
		if (a.Operator != null) BindQueryExpression(a.Operator, false);
		foreach (var item in a.Operands) BindNode(item);
	}

	private void BindBetweenExpression(TernaryExpression a)
	{
		BindNode(a.Condition);
		BindNode(a.ThenBranch);
		BindNode(a.ElseBranch);
	}

	private void BindPairExpression(BinaryPredicateNode a)
	{
		BindNode(a.LeftOperand);
		BindNode(a.RightOperand);
	}

	private void BindJoinList(TableSourceList a)
	{
		// A null list means there are no table sources, so nothing is bound.
		if (a == null) return;
		foreach (var item in a.TableSources) BindTableSource(item);
	}

	/// <summary>
	/// Apply and cross joins bind only their two sides. The four other join types also bind Target.
	/// Any other join type throws ArgumentOutOfRangeException, so each new TableJoinType needs a
	/// case here.
	/// </summary>
	private void BindJoinByType(ContextMergeNode a)
	{
		switch (a.Modifier.GetJoinType())
		{
			case TableJoinType.CrossApply:
			case TableJoinType.CrossJoin:
			case TableJoinType.OuterApply:
				BindTableSource(a.Left);
				BindTableSource(a.Right);
				break;
			case TableJoinType.FullOuterJoin:
			case TableJoinType.InnerJoin:
			case TableJoinType.LeftOuterJoin:
			case TableJoinType.RightOuterJoin:
				BindTableSource(a.Left);
				BindTableSource(a.Right);
				BindNode(a.Target);
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}
}
