/*
 * Resolves names in parsed Synapse SQL by walking statement and expression nodes and tying each
 * name to a ContextInfo declaration held in the current Scope chain. Queries, common table
 * expressions and union or subquery branches each run in a child scope. The Scope property is
 * swapped on entry and restored in finally blocks, so bindings made inside a branch do not leak
 * out of it. BindNode dispatches on node type to small helpers. Those helpers recurse back into
 * BindNode and end in BindNameReference or BindIdentifier, which search scopes from the innermost
 * outward and then fall back to schema objects. Names that cannot be resolved are reported through
 * LogUnknown, and conflicting matches through LogAmbiguous.
 */
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;
using System.Collections.Generic;
using System.Linq;
using Util.Extensions;

namespace Parser.TSQL.Synapse.Binding
{
	public partial class SynapseBinder : BaseBinder
	{
		/// <summary>
		/// Binds the collation node first, then passes each option to BindColumnDefinition, which
		/// may declare constraint names in the current scope.
		/// </summary>
		private void BindCreateTable(ColumnDefinitionNode2 node)
		{
			BindNode(node.Collation);
			node.Options.ForEach(BindColumnDefinition);
		}

		/// <summary>
		/// Declares the constraint's name when it has one. Only a Default constraint has a child
		/// expression bound; any ColumnConstraintType not listed in the switch throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		private void BindColumnDefinition(ColumnConstraintNode constraint)
		{
			if(constraint.Expression != null)
				Scope.Declare(constraint.Expression.ObjectIdentifier, ContextType.Constraint, null);

			switch(constraint.GetConstraintType())
			{
				case ColumnConstraintType.Default:
					BindNode(constraint.Reference.Option);
					break;
				case ColumnConstraintType.Check:
				case ColumnConstraintType.ForeignKey:
				case ColumnConstraintType.Nullability:
				case ColumnConstraintType.PrimaryKey:
				case ColumnConstraintType.UniqueKey:
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Resolves the referenced table, then looks up ReferencedColumns[0] among that table's
		/// items. The list must therefore hold at least one column.
		/// </summary>
		private void BindJoinClause(ForeignKeyConstraint node)
		{
			var tableInfo = ResolveObjectReference2(node.ReferencedTable, node);
			DefineReference(node.ReferencedTable, ContextType.Table, node, tableInfo);

			var column = node.ReferencedColumns[0];
			DefineReference(column, ContextType.TableColumn, node, tableInfo.FindItem(column.Name));
		}

		/// <summary>
		/// The WITH clause is bound before the body so that CTE names are already declared in the
		/// current scope when the body references them. The top-level query passes keepDeclarations
		/// true.
		/// </summary>
		private void BindSelectStatement(SelectStatement statement)
		{
			if(statement == null)
				return;

			BindWithClause(statement.WithClause);
			BindQueryOptions(statement.QueryOption);
			BindQueryExpression(statement.SelectClause, true);
		}

		private void BindWithClause(ListNode node)
		{
			if(node == null)
				return;

			node.Items.ForEach(BindCommonTableExpression);
		}

		/// <summary>
		/// The CTE name is declared in the enclosing scope before its body is bound. An explicit
		/// column list adds its columns as items first. After that, the columns collected from the
		/// body's select list are added, so a reference like cte.col is resolved through FindItem.
		/// </summary>
		private void BindCommonTableExpression(KeyValueNode cte)
		{
			var cteInfo = Scope.Declare(cte.Key, ContextType.CteDatasetAlias, null);

			foreach(var column in cte.Extras)
				cteInfo.AddItem(DefineDeclaration(column, ContextType.DataSetColumn, cte));

			BindQueryExpression(cte.Value, false);
			cteInfo.AddItems(CollectSelectContexts(cte.Value));
		}

		/// <summary>
		/// The body and its ORDER BY share one child scope. With keepDeclarations true, that scope
		/// is left through LeaveWithDeclarations; otherwise it is left through Leave. Each entry in
		/// Items then gets a fresh child of outerScope rather than of the body's scope, so a branch
		/// cannot see aliases declared in the body or in another branch.
		/// </summary>
		private void BindQueryExpression(QueryExpressionNode node, bool keepDeclarations)
		{
			var outerScope = Scope;
			Scope = outerScope.Enter();
			try
			{
				BindQueryTerm(node.Body);
				if(node.Clause != null)
					BindOrderByClause(node.Clause);
			}
			finally
			{
				// This runs in finally so that Scope is restored to a parent even when binding
				// throws; otherwise later statements would bind inside a stale inner scope.
				Scope = keepDeclarations ? Scope.LeaveWithDeclarations() : Scope.Leave();
			}

			foreach(var branch in node.Items)
			{
				Scope = outerScope.Enter();
				try
				{
					BindSubqueryBranch(branch);
				}
				finally
				{
					Scope = Scope.Leave();
				}
			}
		}

		private void BindUnionBranch(JoinClause2 branch)
		{
			BindQueryExpression(branch.Source, false);
		}

		private void BindSubqueryBranch(JoinClause2 branch)
		{
			BindQueryExpression(branch.Source, false);
		}

		/// <summary>
		/// Follows Inner4 until a term carries a Query. The union branches are bound after it, each
		/// through BindQueryExpression in its own scope.
		/// </summary>
		private void BindQueryTerm(QueryExpression2 term)
		{
			if(term.Query != null)
				BindQuerySpecification(term.Query);
			else
				BindQueryTerm(term.Inner4);

			term.Clauses.ForEach(BindUnionBranch);
		}

		/// <summary>
		/// Binding order matters here. BindTableSources runs first so that table and alias
		/// declarations exist before the having, ordering, compute and select-list expressions are
		/// resolved against them.
		/// </summary>
		private void BindQuerySpecification(QuerySpecification query)
		{
			BindTableSources(query.GroupByClause);
			BindWhereClause(query.HavingClause);

			if(query.OrderByClause != null)
			{
				foreach(var item in query.OrderByClause.Items)
					BindNode(item.Expression);
			}

			BindNode(query.ComputeClause);

			foreach(var column in query.SelectClause.Nodes)
				BindNamedColumn(column, ContextType.ColumnAlias);

			// A non-null WhereClause supplies a target name. If no declaration with that name
			// exists, it is declared in the declaration scope, and the specification's collected
			// columns are added to it as items.
			var targetName = query.WhereClause;
			if(targetName != null)
			{
				var fqn = targetName.FullName2;
				var targetInfo = Scope.Find(fqn);
				if(targetInfo == null)
					targetInfo = GetDeclarationScope().Declare(targetName.ObjectIdentifier, IsTemporaryName(fqn) ? ContextType.TemporaryTable : ContextType.Table, null);

				targetInfo.AddItems(CollectFromSpecification(query));
			}

			BindNode(query.FromClause?.Condition);
		}

		private Scope GetDeclarationScope()
		{
			// Uses the Master binder's scope when one is set, so that target tables declared by a
			// nested binder are visible to the master; otherwise falls back to the current scope.
			return Master?.Scope ?? Scope;
		}

		/// <summary>
		/// The value is bound before the alias Target is declared. An expression therefore cannot
		/// resolve to the alias it defines in the same column.
		/// </summary>
		private void BindNamedColumn(AssignmentNode2 column, ContextType type)
		{
			BindNode(column.Value);
			BindIdentifier(column.Name);
			Scope.DeclareIfNotNull(column.Target, type, null);

			if(column.Collation != null)
				BindOptionalClause(column.Collation);
		}

		/// <summary>
		/// True only for a single-part name starting with '#'. For example, "#stage" yields true,
		/// while "dbo.#stage" yields false because it has a parent.
		/// </summary>
		private static bool IsTemporaryName(Meta.FullyQualifiedName fqn)
		{
			return !fqn.HasParent() && fqn.Name.StartsWith('#');
		}

		private void BindDeclareStatement(DeclareVariableStatement node)
		{
			// Any DeclareType other than Cursor or Variables throws ArgumentOutOfRangeException.
			switch(node.GetDeclareType())
			{
				case DeclareType.Cursor:
					Scope.Declare(node.Target, ContextType.Cursor, null);
					BindStatementBlock(node.Value);
					break;
				case DeclareType.Variables:
					// Each variable is declared before its own initializer is bound, and before
					// later variables are handled. In DECLARE @a int = 1, @b int = @a, the @a in
					// the second initializer therefore resolves.
					node.Declarations.ForEach(declaration =>
					{
						// Only the current scope is checked. A duplicate is reported, but it is
						// still declared again and its value is still bound.
						if(Scope.HasDeclaration(declaration.Identifier))
							AddError(new SemanticError($"Duplicate declaration: {declaration.Identifier}", declaration.TextRange));

						Scope.Declare(declaration.Identifier, ContextType.Variable, declaration);
						BindNode(declaration.Value);
					});
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Binds the block's Name first, then switches to block.Name.Scope to bind the item
		/// identifiers, and always restores the caller's scope afterward.
		/// </summary>
		private void BindStatementBlock(StatementBlock6 block)
		{
			if (block == null)
				return;
			
			var lastScope = Scope;

			try
			{
				BindStatementBody(block.Name);
				Scope = block.Name.Scope;

				BindIdentifiers(block.Items);
			}
			finally
			{
				Scope = lastScope;
			}
		}

		private void BindNode(SqlExpression node)
		{
			if(node == null)
				return;

			// This is a C# type-pattern switch, so the first matching case wins; a derived type
			// listed after its base would never be reached. Node types with no case fall through
			// without any binding or error.
			switch(node)
			{
				case FullyQualifiedNameNode name:
					BindNameReference(name);
					break;
				case SimpleName name:
					BindIdentifier(name);
					break;
				case QueryExpressionNode query:
					BindQueryExpression(query, false);
					break;
				case DelegatingExpression expression:
					BindNode(expression.Inner6);
					break;
				case BinaryPredicateNode predicate:
					BindBinaryOperands(predicate);
					break;
				case TernaryExpression expression:
					BindBetweenOperands(expression);
					break;
				case NegatableConditionNode condition:
					BindCaseExpression(condition);
					break;
				case NotExpression2 expression:
					BindReturnNode(expression);
					break;
				case ClauseListNode clauses:
					BindGroupedNode(clauses);
					break;
				case BinaryExpression2 expression:
					BindRangeNode(expression);
					break;
				case UnaryExpression3 expression:
					BindPrintNode(expression);
					break;
				case QuantifiedComparison comparison:
					BindWhileNode(comparison);
					break;
				case WrapperNode10 wrapper:
					BindNode(wrapper.Inner5);
					break;
				case WrappedNode2 wrapper:
					BindBlockExpression(wrapper);
					break;
				case ClauseListNode4 clauses:
					BindCaseExpression(clauses);
					break;
				case CaseExpression2 expression:
					BindIfNode(expression);
					break;
				case ExtendedStatement statement:
					BindAliasedExpression(statement);
					break;
				// A QueryOptionsNode without a Name is skipped entirely, so its options are not
				// bound either.
				case QueryOptionsNode call:
					if(call.Name != null)
						BindFunctionCall(call);
					break;
				case TypedPairNode pair:
					BindOperationNode(pair);
					break;
				case ParenthesizedNode5 parenthesis:
					BindUnaryNode(parenthesis);
					break;
				case ChildFiveNode node5:
					BindConditionalNode(node5);
					break;
				case IndexDefinition2 index:
					BindFunctionDefinition(index);
					break;
				case PredicateExpression predicate:
					BindAssignmentNode(predicate);
					break;
				case SingleChildNode4 child:
					BindLeftOperand(child);
					break;
				case PlaceholderNode7 placeholder:
					BindRightOperand(placeholder);
					break;
				case ComparisonNode2 comparison:
					BindTargetNode(comparison);
					break;
				case TableOptionsNode3 source:
					BindFromSource(source);
					break;
				case SingleOperandNode operand:
					BindGetNode(operand);
					break;
				case IdentityFunction2 identity:
					BindIntNode(identity);
					break;
				case ChildQuadNode quad:
					BindLetNode(quad);
					break;
				case ColumnDefinitionNode5 column:
					BindLexicalNode(column);
					break;
				case ScopedBlock block:
					BindNewNode(block);
					break;
				case BinaryTypedNode typed:
					BindNotNode(typed);
					break;
				case WrappedOperandNode wrapped:
					BindObjectNode(wrapped);
					break;
				case HeadMiddleTailNode headMiddleTail:
					BindOffsetNode(headMiddleTail);
					break;
				case PercentileFunction percentile:
					BindOutNode(percentile);
					break;
				case ParenthesizedNode2 parenthesis:
					BindRefNode(parenthesis);
					break;
				case AstLeafNode leaf:
					BindSetNode(leaf);
					break;
				case BinaryOperatorNode binary:
					BindSqlNode(binary);
					break;
				case AliasedNode aliased:
					BindTryNode(aliased);
					break;
				case HeadBodyNode headBody:
					BindVarNode(headBody);
					break;
				case TryConvertFunction convert:
					BindArgumentNode(convert);
					break;
				case JoinClause join:
					BindBaseNode(join);
					break;
				case WrappedNode5 parameter:
					ResolveParameterReference(parameter);
					break;
				case ExpressionPairNode pair:
					BindNamedBlock(pair);
					break;
				// Literal and plain leaf nodes carry no names, so nothing is bound for them.
				case QuotedStringLiteral _:
				case NumericLiteral _:
				case NamedNode3 _:
				case RealLiteral2 _:
				case EmptyTypedNode _:
					break;
				case WrappedExpressionNode wrapped:
					DeclareAliasInfo(wrapped);
					break;
				case BinaryConditionNode condition:
					BindTernaryNode(condition);
					break;
				case TrimExpressionNode trim:
					BindBinaryNode(trim);
					break;
				case SubqueryStatement subquery:
					BindBodyReference(subquery);
					break;
				case FlaggedPairNode2 pair:
					BindPairNode(pair);
					break;
				case SimpleNode _:
					break;
				case OdbcExpressionNode odbc:
					BindFunctionCall(odbc.LeftOperand);
					break;
			}
		}

		private void BindPairNode(FlaggedPairNode2 node)
		{
			BindNode(node.First);
			BindNode(node.Second);
		}

		private void BindBodyReference(SubqueryStatement node)
		{
			BindFunctionCall(node.Subquery);
		}

		private void BindBinaryNode(TrimExpressionNode node)
		{
			BindNode(node.TrimCharacters);
			BindNode(node.TrimSource);
		}

		/// <summary>
		/// Both operands are bound before the optional Operator list; BindOptionalList ignores a
		/// null list.
		/// </summary>
		private void BindTernaryNode(BinaryConditionNode node)
		{
			BindNode(node.Left);
			BindNode(node.Right);
			BindOptionalList(node.Operator);
		}

		private void BindOptionalList(FlaggedListNode node)
		{
			if(node == null)
				return;

			BindNodes(node.Items);
		}

		private static void DeclareAliasInfo(WrappedExpressionNode node)
		{
			// Constructs a ContextInfo of kind BuiltInFunction for Inner9 without a declaring
			// construct. No child of the node is bound.
			new ContextInfo(node.Inner9, ResolvedKind.BuiltInFunction, ContextType.Function, null);
		}

		private void BindNamedBlock(ExpressionPairNode node)
		{
			ResolveSynonymReference(node.First, node);
			BindOrderByClause(node.Second);
		}

		private void BindLeftOperand(SingleChildNode4 node)
		{
			BindOptionalClause(node.Child);
		}

		private void BindRightOperand(PlaceholderNode7 node)
		{
			BindOptionalClause(node.Body);
		}

		private void BindTargetNode(ComparisonNode2 node)
		{
			BindNode(node.Right);
			BindOptionalClause(node.Left);
		}

		private void BindGetNode(SingleOperandNode node)
		{
			BindNode(node.Operand);
		}

		private void BindLetNode(ChildQuadNode node)
		{
			BindNode(node.FirstChild);
			BindOptionalClause(node.SecondChild);
		}

		private void BindLexicalNode(ColumnDefinitionNode5 node)
		{
			BindNode(node.DataType);
			BindOptionalClause(node.ColumnName);
		}

		private void BindNewNode(ScopedBlock node)
		{
			BindNode(node.Condition);
			BindOptionalClause(node.Body);
		}

		private void BindObjectNode(WrappedOperandNode node)
		{
			BindOptionalClause(node.Body);
		}

		private void BindGroupedNode(ClauseListNode node)
		{
			BindNode(node.Header);
			foreach(var entry in node.Entries)
				BindFunctionCall(entry);
		}

		private void BindOffsetNode(HeadMiddleTailNode node)
		{
			BindNode(node.Head);
		}

		private void BindRefNode(ParenthesizedNode2 node)
		{
			BindOptionalClause(node.Inner3);
		}

		private void BindSetNode(AstLeafNode node)
		{
			BindOptionalClause(node.Body);
		}

		private void BindBaseNode(JoinClause node)
		{
			BindNode(node.Source);
		}

		private void BindAliasedExpression(ExtendedStatement node)
		{
			// The Left part is treated as a built-in function in the same way. Only Right and
			// Modifier are searched for names.
			new ContextInfo(node.Left, ResolvedKind.BuiltInFunction, ContextType.Function, null);
			BindNode(node.Right);
			BindOptionalClause(node.Modifier);
		}

		private void BindTryNode(AliasedNode node)
		{
			BindOptionalClause(node.Body);
		}

		private void BindOutNode(PercentileFunction node)
		{
			BindNode(node.Value);
			BindTableHint(node.Order);
			BindStatementList(node.Partition);
		}

		private void BindVarNode(HeadBodyNode node)
		{
			BindNode(node.Head);
			BindNoOp(node.Body);
		}

		private void BindFromSource(TableOptionsNode3 node)
		{
			BindNameReference(node.Table);
			BindNode(node.FirstBound);
			BindNode(node.SecondBound);
			BindNode(node.ThirdBound);
			node.Items.ForEach(BindParameter);
		}

		private void BindFunctionDefinition(IndexDefinition2 node)
		{
			BindNameReference(node.Owner);
			BindNode(node.Filegroup);
			BindNode(node.PartitionScheme);
			BindNode(node.Compression);
			// Each index column is bound through BindNamedColumn, so any column Target is declared
			// in the current scope as a Parameter.
			node.IndexColumns.ForEach(column => BindNamedColumn(column, ContextType.Parameter));
		}

		private void BindConditionalNode(ChildFiveNode node)
		{
			BindNode(node.First);
			BindIdentifier(node.Third);
			BindNode(node.Second);
			BindIdentifier(node.Fourth);
			BindNode(node.Fifth);
		}

		private void BindArgumentNode(TryConvertFunction node)
		{
			BindNode(node.Left);
			BindNoOp(node.Source);
		}

		private void BindIntNode(IdentityFunction2 node)
		{
			BindNode(node.First);
			BindNode(node.Second);
			BindNoOp(node.Operand);
		}

		private void BindOperationNode(TypedPairNode node)
		{
			BindNode(node.Key);
			BindNoOp(node.Value);
		}

		private void BindUnaryNode(ParenthesizedNode5 node)
		{
			BindNode(node.Inner8);
		}

		private void BindNotNode(BinaryTypedNode node)
		{
			BindNode(node.LeftTyped);
			BindNode(node.RightTyped);
		}

		private void BindSqlNode(BinaryOperatorNode node)
		{
			BindNode(node.LeftOperand);
			BindNode(node.RightOperand);
		}

		/// <summary>
		/// Handles only unqualified names inside a CREATE TRIGGER statement, looking them up as
		/// columns of the trigger's Owner object. When there is no trigger, no owner object or no
		/// matching column, the node is left unresolved and nothing is reported.
		/// </summary>
		private void ResolveParameterReference(WrappedNode5 node)
		{
			if(node.Inner7.HasSchema())
				return;

			var trigger = node.FindParentOfType<CreateTriggerStatement>();
			if(trigger == null)
				return;

			var column = FindObjectByName(trigger.Owner)?.FindItem(node.Inner7.GetObjectName4());
			if(column == null)
				return;

			var info = new ContextInfo(node.Inner7, ResolvedKind.Reference, ContextType.TableColumn, null);
			info.MakeReferenceTo(column);
		}

		private void BindAssignmentNode(PredicateExpression node)
		{
			BindNoOp(node.Selector);
			BindNode(node.WhenValue);
			if(node.ElseValue != null)
				BindNode(node.ElseValue);
		}

		private void BindReturnNode(NotExpression2 node)
		{
			BindNode(node.Operand);
		}

		private void BindBlockExpression(WrappedNode2 node)
		{
			BindQueryExpression(node.Inner2, false);
		}

		/// <summary>
		/// Either part may be null. Source is bound before Condition.
		/// </summary>
		private void BindOptionalClause(FourPartNode node)
		{
			if(node == null)
				return;

			if(node.Source != null)
				BindStatementList(node.Source);
			if(node.Condition != null)
				BindOrderByClause(node.Condition);
		}

		private void BindOrderByClause(SetClauseNode2 node)
		{
			if(node != null)
				node.Assignments.ForEach(BindOrderItem);
		}

		private void BindOrderItem(OptionalClause2 node)
		{
			BindNode(node.Clause);
			BindIdentifier(node.Name);
		}

		private void BindTableHint(ConstraintEntry node)
		{
			BindNameReference(node.Constraint);
		}

		private void BindStatementList(ExpressionList2 node)
		{
			if(node == null)
				return;

			foreach(var item in node.Items)
				BindNode(item);
		}

		private void BindNameReferences(IEnumerable<FullyQualifiedNameNode> names)
		{
			names.ForEach(BindNameReference);
		}

		private void BindIdentifiers(IEnumerable<SimpleName> names)
		{
			names.ForEach(BindIdentifier);
		}

		private void BindNodes(IEnumerable<SqlExpression> nodes)
		{
			nodes.ForEach(BindNode);
		}

		/// <summary>
		/// The lookup order is: skip names already resolved; the built-in keyword case; for
		/// schema-qualified names, an exact object, then a TableSource matching the last part, then
		/// column resolution. Unqualified names try a parameterless function, then every scope from
		/// the innermost outward, then the object under DefaultSchema, and are reported as unknown
		/// only when every step fails.
		/// </summary>
		private void BindNameReference(FullyQualifiedNameNode name)
		{
			if(name == null || name.IsResolved)
				return;

			if(TryBindBuiltInName(name))
				return;

			if(name.HasSchema())
			{
				var info = FindInfo(name.FullName2);
				if(info != null)
				{
					name.AssignInfo(info);
					return;
				}

				info = FindInfoIgnoringParent(name.FullName2.Name);
				if(info != null && info.Type == ContextType.TableSource)
				{
					DefineReference(name, info.Type, info.Construct, info);
					return;
				}

				ResolveQualifiedColumn(name);
				return;
			}

			if(ResolveParameterlessFunction(name))
				return;

			for(var scope = Scope; scope != null; scope = scope.Parent)
			{
				if(TryResolveInScope(name, scope))
					return;
			}

			// For example, an unqualified name orders that matched no scope is retried as
			// DefaultSchema.orders.
			var objectInfo = FindObject(name.FullName2.WithParent(DefaultSchema));
			if(objectInfo != null)
			{
				DefineReference(name, objectInfo.Type, objectInfo.Construct, objectInfo);
				return;
			}

			if(LogMissingAutomaticallyQualifiedColumn(name))
				return;

			LogUnknown(name.FullName2, name, InvalidReferenceType.Column);
		}

		/// <summary>
		/// Matches only the name returned by StringResolver, and only when the node sits directly
		/// under an AssignmentNode2, ExtendedStatement or FullTextSearchNode. Such a name is marked
		/// as a keyword column rather than looked up.
		/// </summary>
		private static bool TryBindBuiltInName(FullyQualifiedNameNode name)
		{
			if(name.GetObjectName4() != StringResolver.GetString(-322505900))
				return false;

			var parent = name.ParentNode;
			if(!(parent is AssignmentNode2 || parent is ExtendedStatement || parent is FullTextSearchNode))
				return false;

			new ContextInfo(name, ResolvedKind.Keyword, ContextType.Column, null);
			return true;
		}

		/// <summary>
		/// Collects candidates from a single scope. A declaration counts when its whole name
		/// matches. Otherwise, for an unqualified name, or when the name's parent part matches the
		/// declaration, the declaration's item with the last part counts. For t.c, declaration t
		/// contributes its item c. For a bare c, every declaration with an item c may contribute,
		/// except items that require qualification.
		/// </summary>
		private bool TryResolveInScope(INameNode name, Scope scope)
		{
			var fqn = name.FullName2;
			var candidates = new List<ContextInfo>();

			foreach(var declaration in scope.Declarations)
			{
				if(declaration.Is(fqn, Engine))
				{
					candidates.Add(declaration);
				}
				else if(!fqn.HasParent() || declaration.Is(fqn.ShiftedRight(), Engine))
				{
					var item = declaration.FindItem(fqn.Name);
					if(item != null && (!item.QualificationRequiredInReferences(true) || fqn.HasParent()))
						candidates.Add(item);
				}
			}

			switch(candidates.Count)
			{
				case 0:
					return false;
				case 1:
					DefineReference(name, candidates[0].Type, Master, candidates[0]);
					return true;
				// Only the first two candidates are compared. If one is a reference to the other,
				// the referencing one wins, for example a CTE column defined by the column it
				// selects. Ambiguity is still reported with a true result, which stops the caller
				// from searching outer scopes.
				default:
					var first = candidates[0];
					var second = candidates[1];
					if(ReferenceEquals(first.ReferenceTo, second))
					{
						DefineReference(name, first.Type, Master, first);
						return true;
					}
					if(ReferenceEquals(second.ReferenceTo, first))
					{
						DefineReference(name, second.Type, Master, second);
						return true;
					}

					var node = (AstNode)name;
					var picked = PickAliasCandidate(candidates, node);
					if(picked != null)
					{
						DefineReference(name, picked.Type, Master, picked);
						return true;
					}

					LogAmbiguous(fqn, node, InvalidReferenceType.Column, candidates);
					return true;
			}
		}

		/// <summary>
		/// Returns a choice only for exactly two candidates of different types, and only when the
		/// name's parent is an OptionalClause2, the node BindOrderItem handles. In that case the
		/// ColumnAlias is preferred, so ORDER BY total binds to SELECT x AS total rather than to a
		/// table column named total.
		/// </summary>
		private static ContextInfo PickAliasCandidate(List<ContextInfo> candidates, AstNode node)
		{
			if(candidates.Count != 2)
				return null;

			var first = candidates[0];
			var second = candidates[1];
			if(first.Type == second.Type)
				return null;

			if(node.ParentNode is OptionalClause2)
			{
				if(first.Type == ContextType.ColumnAlias)
					return first;
				if(second.Type == ContextType.ColumnAlias)
					return second;
			}

			return null;
		}

		/// <summary>
		/// Splits a name into its owner part and its last part; for a.b.c the owner is a.b. Column
		/// aliases are excluded when looking for the owner, because an alias cannot own columns.
		/// </summary>
		private void ResolveQualifiedColumn(FullyQualifiedNameNode name)
		{
			var fqn = name.FullName2;
			var ownerName = fqn.ShiftedRight();
			var owner = Scope.FindExceptColumnAlias(ownerName);

			if(owner == null && !ownerName.HasParent())
			{
				var anyOwner = Scope.Find(ownerName);
				// When nothing named like the owner exists and the last part is a special function
				// name, the owner part is tried as a column of the current scope. In x.Name, for
				// example, x is resolved as a table column.
				if(anyOwner == null && IsSpecialFunctionName(fqn.Name))
				{
					var column = new SimpleName(ownerName.Name, name.TextRange);
					if(TryResolveInScope(column, Scope) && column.Info.Type == ContextType.TableColumn)
					{
						name.AssignInfo(column.Info);
						return;
					}
				}

				var item = anyOwner != null ? anyOwner.FindItem(fqn.Name) : null;
				if(item != null)
				{
					DefineReference(name, ContextType.Column, Master, item);
					return;
				}
			}

			if(owner != null)
			{
				var item = owner.FindItem(fqn.Name);
				if(item != null)
				{
					// Parent is set to the owner, so the reference records which data set supplied
					// the column.
					DefineReference(name, ContextType.Column, Master, item).Parent = owner;
					return;
				}

				// For a data-set alias that lacks the column, the error names alias.column using
				// the alias's own declared name rather than the text as written.
				if(owner.Type == ContextType.DatasetAlias)
				{
					var aliasName = owner.NameNode;
					if(aliasName == null)
						throw new Exception(StringResolver.GetString(-322517577));

					LogUnknown(aliasName.FullName2.AddChild(fqn.Name), name, InvalidReferenceType.Column);
					return;
				}
			}

			LogUnknown(fqn, name, InvalidReferenceType.Column);
		}

		/// <summary>
		/// A direct declaration found by Scope.Find wins and is referenced with type Unknown. Only
		/// after that are item-level matches searched scope by scope. The unknown-name report uses
		/// the single-part name.
		/// </summary>
		private void BindIdentifier(SimpleName name)
		{
			if(name == null)
				return;

			var info = Scope.Find(name.Name);
			if(info != null)
			{
				DefineReference(name, ContextType.Unknown, Master, info);
				return;
			}

			for(var scope = Scope; scope != null; scope = scope.Parent)
			{
				if(TryResolveInScope(name, scope))
					return;
			}

			LogUnknown(new Meta.FullyQualifiedName(name.Name, false), name, InvalidReferenceType.Column);
		}

		private void BindCaseExpression(ClauseListNode4 node)
		{
			foreach(var item in node.Items)
				BindNode(item);

			foreach(var item in node.OtherItems)
				BindNode(item);

			if(node.LeadItem != null)
				BindNode(node.LeadItem);
		}

		private void BindIfNode(CaseExpression2 node)
		{
			BindNode(node.ElseExpression);
			node.WhenExpressions.ForEach(BindNode);
			node.ThenExpressions.ForEach(BindNode);
			BindNode(node.OperandExpression);
		}

		/// <summary>
		/// The body is empty, so every data-type child passed here is skipped by binding.
		/// </summary>
		private void BindNoOp(DataTypeReference node)
		{
		}

		private void BindRangeNode(BinaryExpression2 node)
		{
			BindNode(node.Left);
			BindNode(node.Right);
		}

		private void BindPrintNode(UnaryExpression3 node)
		{
			BindNode(node.Operand);
		}

		/// <summary>
		/// The left operand is bound in the current scope, and the subquery in its own child scope.
		/// </summary>
		private void BindWhileNode(QuantifiedComparison node)
		{
			BindNode(node.Operand);
			BindQueryExpression(node.Subquery, false);
		}

		/// <summary>
		/// When ResolveFunctionCall reports success, the method returns before the argument loop
		/// runs. Otherwise, after the built-in check, an unresolved name is looked up as a schema
		/// object and marked as a function, and the arguments are bound whether or not that lookup
		/// succeeded.
		/// </summary>
		private void BindFunctionCall(QueryOptionsNode node)
		{
			if(ResolveFunctionCall(node))
				return;

			if(TryBindBuiltInFunction(node))
				return;

			if(!node.Name.IsResolved)
			{
				var info = FindObjectByName(node.Name);
				if(info != null)
					DefineReference(node.Name, ContextType.Function, node, info);
			}

			foreach(var argument in node.Options.Select(option => option.Operand))
				BindNode(argument);
		}

		private bool TryBindBuiltInFunction(QueryOptionsNode node)
		{
			// The comparison ignores case, because both sides are upper-cased invariantly. The
			// name must already carry an Info for AssignKind to be called on it.
			if(node.Name.GetObjectName4().ToUpperInvariant() == "throw".ToUpperInvariant())
				node.Name.Info.AssignKind(ResolvedKind.BuiltInFunction); // super hack
			else
				return false;

			// The arguments of the built-in call are still bound, so names inside them are
			// resolved and reported like any other expression.
			foreach(var argument in node.Options.Select(option => option.Operand))
				BindNode(argument);

			return true;
		}
	}
}
