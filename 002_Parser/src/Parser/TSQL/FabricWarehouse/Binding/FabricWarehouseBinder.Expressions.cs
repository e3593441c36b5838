/*
 * Binds names in the statement and expression trees of one script. BindNode switches on the node's
 * runtime type and hands each node to a small helper, which binds that node's children by calling
 * BindNode again. Names are resolved against the shared Scope chain from the innermost scope
 * outward, then against catalog objects in DefaultSchema. Declarations add entries to that chain.
 * Names that cannot be matched are recorded as unknown or ambiguous instead of throwing. Built-in
 * columns, functions and procedures are tried before any user declaration, and a function call's
 * arguments are bound only when no built-in path has already bound them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;
using Util.Extensions;

namespace Parser.TSQL.FabricWarehouse.Binding;

public partial class FabricWarehouseBinder: BaseBinder
{

	private void BindDeclareStatement(DeclareVariableStatement aDeclare)
	{
		switch (aDeclare.GetDeclareType())
		{
			case DeclareType.Cursor:
				{
					Scope.Declare(aDeclare.Target,ContextType.Cursor,null);
					BindStatementWithScope(aDeclare.Value);
					break;
				}
			case DeclareType.Variables:
				{
					aDeclare.Declarations.ForEach
					(
						aVariable =>
						   {

							   if (Scope.HasDeclaration(aVariable.Identifier))
								   AddError(new SemanticError($"duplicate definition of {aVariable.Identifier}",aVariable.TextRange));


							   Scope.Declare(aVariable.Identifier,ContextType.Variable,aVariable);

							   BindNode(aVariable.Value);
						   }
					);
					break;
				}
			default:
				// Any declare type other than cursor or variables stops binding with an exception.
				throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// A null body is skipped. The body is bound first; then Scope is switched to the scope held by
	/// aCursor.Name, so Items are resolved there. The finally block puts back the caller's scope
	/// even when binding throws, so later statements never see the cursor's scope.
	/// </summary>
	private void BindStatementWithScope(StatementBlock6? aCursor)
	{
		if (aCursor == null)
			return;

		var current_scope=Scope;
		var lSchema    =CurrentSchema;

		try
		{
			BindStatementBody(aCursor.Name);
			Scope=aCursor.Name.Scope;
			BindIdentifierNames(aCursor.Items);
		}
		finally
		{
			Scope=current_scope;
		}
	}

	/// <summary>
	/// A null node is skipped. C# type patterns are tested in order and the first match wins, so a
	/// case for a derived type placed after its base type would never be reached. Literal and
	/// SimpleNode cases do nothing, and any type not listed here is left unbound without an error.
	/// </summary>
	private void BindNode(SqlExpression? aNode)
	{
		if (aNode==null)
			return;

		switch (aNode)
		{
			case FullyQualifiedNameNode lName:
				BindColumnReference(lName);
				break;

			case SimpleName lSimpleName:
				BindIdentifier(lSimpleName);
				break;

			case QueryExpressionNode lQuery:
				BindQueryExpression(lQuery,false);
				break;

			case DelegatingExpression lDelegating:
				BindNode(lDelegating.Inner6);
				break;

			case BinaryPredicateNode lPredicate:
				BindPairExpression(lPredicate);
				break;

			case TernaryExpression lTernary:
				BindBetweenNode(lTernary);
				break;

			case NegatableConditionNode lCondition:
				BindProcedureCall(lCondition);
				break;

			case NotExpression2 lNot:
				BindGroupingNode(lNot);
				break;

			case ClauseListNode lClauseList:
				BindTableSourceGroup(lClauseList);
				break;

			case BinaryExpression2 lBinary:
				BindChainedAssignment(lBinary);
				break;

			case UnaryExpression3 lUnary:
				BindUnaryOperand(lUnary);
				break;

			case QuantifiedComparison lQuantified:
				BindPrintStatement(lQuantified);
				break;

			case WrapperNode10 lWrapper:
				BindNode(lWrapper.Inner5);
				break;

			case WrappedNode2 lWrapped:
				BindSubqueryPredicate(lWrapped);
				break;

			case ClauseListNode4 lClauses:
				BindMergeClauses(lClauses);
				break;

			case CaseExpression2 lCase:
				BindTableDefinition(lCase);
				break;

			case ExtendedStatement lExtended:
				BindNamedFunction(lExtended);
				break;

			// BindFunctionCallNode reads aCall.Name straight away, so a call without a name is
			// left unbound.
			case QueryOptionsNode lCall:
				if (lCall.Name!=null)
					BindFunctionCallNode(lCall);
				break;

			case TypedPairNode lTypedPair:
				BindExecuteStatement(lTypedPair);
				break;

			case ParenthesizedNode5 lParen:
				BindLabelNode(lParen);
				break;

			case ChildFiveNode lFive:
				BindWhileStatement(lFive);
				break;

			case IndexDefinition2 lIndex:
				BindMergeBlock(lIndex);
				break;

			case PredicateExpression lPredicateExpression:
				BindSetStatement(lPredicateExpression);
				break;

			case SingleChildNode4 lSingleChild:
				BindAliasedValue(lSingleChild);
				break;

			case PlaceholderNode7 lPlaceholder:
				BindValueWrapper(lPlaceholder);
				break;

			case ComparisonNode2 lComparison:
				BindAssignmentStatement(lComparison);
				break;

			case TableOptionsNode3 lTableOptions:
				BindWithCteBlock(lTableOptions);
				break;

			case SingleOperandNode lSingleOperand:
				BindCastNode(lSingleOperand);
				break;

			case IdentityFunction2 lIdentity:
				BindRangeFunction(lIdentity);
				break;

			case ChildQuadNode lQuad:
				BindLikeExpression(lQuad);
				break;

			case ColumnDefinitionNode5 lColumn:
				BindCompareExpression(lColumn);
				break;

			case ScopedBlock lScoped:
				BindInExpression(lScoped);
				break;

			case BinaryTypedNode lBinaryTyped:
				BindBinaryOperands(lBinaryTyped);
				break;

			case WrappedOperandNode lWrappedOperand:
				BindReturnValue(lWrappedOperand);
				break;

			case HeadMiddleTailNode lHeadMiddleTail:
				BindTopClause(lHeadMiddleTail);
				break;

			case PercentileFunction lPercentile:
				BindInsertStatement(lPercentile);
				break;

			case ParenthesizedNode2 lParenthesized:
				BindCastTarget(lParenthesized);
				break;

			case AstLeafNode lLeaf:
				BindSetClause(lLeaf);
				break;

			case BinaryOperatorNode lOperator:
				BindDatasetReference(lOperator);
				break;

			case AliasedNode lAliased:
				BindTryBlock(lAliased);
				break;

			case HeadBodyNode lHeadBody:
				BindAssignmentNode(lHeadBody);
				break;

			case TryConvertFunction lTryConvert:
				BindFunctionArguments(lTryConvert);
				break;

			case JoinClause lJoin:
				BindVariableReference(lJoin);
				break;

			case WrappedNode5 lWrappedName:
				BindColumnAliasReference(lWrappedName);
				break;

			case ExpressionPairNode lExpressionPair:
				BindSelectTarget(lExpressionPair);
				break;

			case QuotedStringLiteral or NumericLiteral or NamedNode3 or RealLiteral2 or EmptyTypedNode:
				break;

			case WrappedExpressionNode lWrappedExpression:
				RegisterContextInfo(lWrappedExpression);
				break;

			case BinaryConditionNode lBinaryCondition:
				BindCaseExpression(lBinaryCondition);
				break;

			case TrimExpressionNode lTrim:
				BindRangeNode(lTrim);
				break;

			case SubqueryStatement lSubquery:
				BindWrappedNode(lSubquery);
				break;

			case FlaggedPairNode2 lFlaggedPair:
				BindOperandPair(lFlaggedPair);
				break;

			case SimpleNode:
				break;

			// Only the ODBC node's LeftOperand is bound, and it is bound as a function call.
			case OdbcExpressionNode lOdbc:
				BindFunctionCallNode(lOdbc.LeftOperand);
				break;
		}
	}

	private void BindOperandPair(FlaggedPairNode2 aNode)
	{
		BindNode(aNode.First);
		BindNode(aNode.Second);
	}

	private void BindWrappedNode(SubqueryStatement aNode)
	{
		BindFunctionCallNode(aNode.Subquery);
	}

	private void BindRangeNode(TrimExpressionNode aNode)
	{
		BindNode(aNode.TrimCharacters);
		BindNode(aNode.TrimSource);
	}

	/// <summary>
	/// Both operands are bound, then each item in the Operator list; a null Operator list is
	/// skipped in BindWhenClause.
	/// </summary>
	private void BindCaseExpression(BinaryConditionNode aNode)
	{
		BindNode(aNode.Left);
		BindNode(aNode.Right);
		BindWhenClause(aNode.Operator);
	}

	private void BindWhenClause(FlaggedListNode? aNode)
	{
		if (aNode==null)
			return;

		BindChildNodes(aNode.Items);
	}

	/// <summary>
	/// Makes a ContextInfo of function kind for Inner9. The method is static because it reads no
	/// binder state.
	/// </summary>
	private static void RegisterContextInfo(WrappedExpressionNode aNode)
	{
		new ContextInfo(aNode.Inner9,ResolvedKind.Function,ContextType.Function,null);
	}

	/// <summary>
	/// First is resolved as a sequence object, with the whole node passed as context, before the
	/// assignments in Second are bound.
	/// </summary>
	private void BindSelectTarget(ExpressionPairNode aNode)
	{
		ResolveSequenceObject(aNode.First,aNode);
		BindExpressionList(aNode.Second);
	}

	private void BindAliasedValue(SingleChildNode4 aNode)
	{
		BindOptionalAttributes(aNode.Child);
	}

	private void BindValueWrapper(PlaceholderNode7 aNode)
	{
		BindOptionalAttributes(aNode.Body);
	}

	private void BindAssignmentStatement(ComparisonNode2 aNode)
	{
		BindNode(aNode.Right);
		BindOptionalAttributes(aNode.Left);
	}

	private void BindCastNode(SingleOperandNode aNode)
	{
		BindNode(aNode.Operand);
	}

	private void BindLikeExpression(ChildQuadNode aNode)
	{
		BindNode(aNode.FirstChild);
		BindOptionalAttributes(aNode.SecondChild);
	}

	private void BindCompareExpression(ColumnDefinitionNode5 aNode)
	{
		BindNode(aNode.DataType);
		BindOptionalAttributes(aNode.ColumnName);
	}

	private void BindInExpression(ScopedBlock aNode)
	{
		BindNode(aNode.Condition);
		BindOptionalAttributes(aNode.Body);
	}

	private void BindReturnValue(WrappedOperandNode aNode)
	{
		BindOptionalAttributes(aNode.Body);
	}

	/// <summary>
	/// The header is bound first. The foreach casts each entry to QueryOptionsNode, so an entry of
	/// any other type throws InvalidCastException.
	/// </summary>
	private void BindTableSourceGroup(ClauseListNode aNode)
	{
		BindNode(aNode.Header);
		foreach (QueryOptionsNode v in aNode.Entries)
			BindFunctionCallNode(v);
	}

	private void BindTopClause(HeadMiddleTailNode aNode)
	{
		BindNode(aNode.Head);
	}

	private void BindCastTarget(ParenthesizedNode2 aNode)
	{
		BindOptionalAttributes(aNode.Inner3);
	}

	private void BindSetClause(AstLeafNode aNode)
	{
		BindOptionalAttributes(aNode.Body);
	}

	private void BindVariableReference(JoinClause aNode)
	{
		BindNode(aNode.Source);
	}

	/// <summary>
	/// Left becomes a function reference without any lookup; then Right and the optional attributes
	/// of Modifier are bound.
	/// </summary>
	private void BindNamedFunction(ExtendedStatement aNode)
	{
		new ContextInfo(aNode.Left,ResolvedKind.Function,ContextType.Function,null);
		BindNode(aNode.Right);
		BindOptionalAttributes(aNode.Modifier);
	}

	private void BindTryBlock(AliasedNode aNode)
	{
		BindOptionalAttributes(aNode.Body);
	}

	/// <summary>
	/// Binds the value, then the Order constraint as a column reference, then each expression in
	/// Partition.
	/// </summary>
	private void BindInsertStatement(PercentileFunction aNode)
	{
		BindNode(aNode.Value);
		BindSourceReference(aNode.Order);
		BindExpressionGroup(aNode.Partition);
	}

	private void BindAssignmentNode(HeadBodyNode aNode)
	{
		BindNode(aNode.Head);
		BindNoOp(aNode.Body);
	}

	/// <summary>
	/// Table goes through full column-reference resolution. The three bounds may be null because
	/// BindNode skips null, and each item goes through BindParameterDeclaration.
	/// </summary>
	private void BindWithCteBlock(TableOptionsNode3 aNode)
	{
		BindColumnReference(aNode.Table);
		BindNode(aNode.FirstBound);
		BindNode(aNode.SecondBound);
		BindNode(aNode.ThirdBound);
		aNode.Items.ForEach(BindParameterDeclaration);
	}

	private void BindMergeBlock(IndexDefinition2 aNode)
	{
		BindColumnReference(aNode.Owner);
		BindNode(aNode.Filegroup);
		BindNode(aNode.PartitionScheme);
		BindNode(aNode.Compression);
		aNode.IndexColumns.ForEach(BindParameterDefault);
	}

	/// <summary>
	/// Plain nodes and simple identifiers alternate: First, Third, Second, Fourth, Fifth.
	/// </summary>
	private void BindWhileStatement(ChildFiveNode aNode)
	{
		BindNode(aNode.First);
		BindIdentifier(aNode.Third);
		BindNode(aNode.Second);
		BindIdentifier(aNode.Fourth);
		BindNode(aNode.Fifth);
	}

	private void BindFunctionArguments(TryConvertFunction aNode)
	{
		BindNode(aNode.Left);
		BindNoOp(aNode.Source);
	}

	private void BindRangeFunction(IdentityFunction2 aNode)
	{
		BindNode(aNode.First);
		BindNode(aNode.Second);
		BindNoOp(aNode.Operand);
	}

	private void BindExecuteStatement(TypedPairNode aNode)
	{
		BindNode(aNode.Key);
		BindNoOp(aNode.Value);
	}

	private void BindLabelNode(ParenthesizedNode5 aNode)
	{
		BindNode(aNode.Inner8);
	}

	private void BindBinaryOperands(BinaryTypedNode aNode)
	{
		BindNode(aNode.LeftTyped);
		BindNode(aNode.RightTyped);
	}

	private void BindDatasetReference(BinaryOperatorNode aNode)
	{
		BindNode(aNode.LeftOperand);
		BindNode(aNode.RightOperand);
	}

	/// <summary>
	/// Applies only to an unqualified name inside a CREATE TRIGGER. The name is looked up as a
	/// column of the trigger's Owner object. If there is no trigger, owner or column, the name is
	/// left unbound and no error is recorded.
	/// </summary>
	private void BindColumnAliasReference(WrappedNode5 aNode)
	{
		if (aNode.Inner7.HasSchema())
			return;

		var lTrigger=aNode.FindParentOfType<CreateTriggerStatement>();
		if (lTrigger==null)
			return;

		var lColumn=FindObjectByName(lTrigger.Owner)?.FindItem(aNode.Inner7.GetObjectName4());
		if (lColumn==null)
			return;

		var lInfo=new ContextInfo(aNode.Inner7,ResolvedKind.ColumnName,ContextType.ColumnReference,null);
		lInfo.MakeReferenceTo(lColumn);
	}

	/// <summary>
	/// Selector is a data type, so nothing is bound for it; ElseValue is optional.
	/// </summary>
	private void BindSetStatement(PredicateExpression aNode)
	{
		BindNoOp(aNode.Selector);
		BindNode(aNode.WhenValue);
		if (aNode.ElseValue!=null)
			BindNode(aNode.ElseValue);
	}

	private void BindGroupingNode(NotExpression2 aNode)
	{
		BindNode(aNode.Operand);
	}

	private void BindSubqueryPredicate(WrappedNode2 aNode)
	{
		BindQueryExpression(aNode.Inner2,false);
	}

	/// <summary>
	/// Source and Condition are optional and independent, so either one may be bound alone.
	/// </summary>
	private void BindOptionalAttributes(FourPartNode? aNode)
	{
		if (aNode==null)
			return;

		if (aNode.Source!=null)
			BindExpressionGroup(aNode.Source);

		if (aNode.Condition!=null)
			BindExpressionList(aNode.Condition);
	}

	private void BindExpressionList(SetClauseNode2? aNode)
	{
		if (aNode!=null)
			aNode.Assignments.ForEach(BindNamedItem);
	}

	/// <summary>
	/// Clause is bound before Name. A Name whose parent is OptionalClause2 lets PickPreferredAlias
	/// prefer a column alias.
	/// </summary>
	private void BindNamedItem(OptionalClause2 aNode)
	{
		BindNode(aNode.Clause);
		BindIdentifier(aNode.Name);
	}

	private void BindSourceReference(ConstraintEntry aNode)
	{
		BindColumnReference(aNode.Constraint);
	}

	private void BindExpressionGroup(ExpressionList2? aNode)
	{
		if (aNode==null)
			return;

		foreach (SqlExpression v in aNode.Items)
			BindNode(v);
	}

	private void BindColumnReferences(IEnumerable<FullyQualifiedNameNode> aNames)
	{
		aNames.ForEach(BindColumnReference);
	}

	private void BindIdentifierNames(IEnumerable<SimpleName> aNames)
	{
		aNames.ForEach(BindIdentifier);
	}

	private void BindChildNodes(IEnumerable<SqlExpression> aNodes)
	{
		aNodes.ForEach(BindNode);
	}

	/// <summary>
	/// Null or already resolved names are skipped. Qualified names try, in order: an exact FindInfo
	/// match, a table source found by last part alone, the built-in column check, and finally
	/// BindQualifiedColumn. Unqualified names try a parameterless built-in, the scope chain, an
	/// object in DefaultSchema, the automatically qualified check, and only then log an unknown
	/// column.
	/// </summary>
	private void BindColumnReference(FullyQualifiedNameNode? aName)
	{
		if (aName==null || aName.IsResolved)
			return;

		if (TryBindBuiltInColumn(aName))
			return;

		if (aName.HasSchema())
		{
			var lInfo=FindInfo(aName.FullName2);
			if (lInfo!=null)
			{
				aName.AssignInfo(lInfo);
				return;
			}

			// Searches by the last part only, ignoring the qualifier, and accepts the result only
			// when it is a table source.
			lInfo=FindInfoIgnoringParent(aName.FullName2.Name);
			if (lInfo!=null && lInfo.Type==ContextType.TableSource)
			{
				DefineReference(aName,lInfo.Type,lInfo.Construct,lInfo);
				return;
			}

			if (TryBindBuiltInColumn(aName))
				return;

			BindQualifiedColumn(aName);
			return;
		}

		if (TryBindParameterlessFunction(aName))
			return;

		// Scopes are walked from the innermost outward and the first scope with any match ends the
		// walk, so inner declarations shadow outer ones. An ambiguity also ends the walk, because
		// TryBindInScope returns true after logging it.
		for (var lScope=Scope; lScope!=null; lScope=lScope.Parent)
		{
			if (TryBindInScope(aName,lScope))
				return;
		}

		// Lets an unqualified name such as T match the catalog object DefaultSchema.T.
		var lObject=FindObject(aName.FullName2.WithParent(DefaultSchema));
		if (lObject!=null)
		{
			DefineReference(aName,lObject.Type,lObject.Construct,lObject);
			return;
		}

		if (LogMissingAutomaticallyQualifiedColumn(aName))
			return;

		LogUnknown(aName.FullName2,aName,InvalidReferenceType.Column);
	}

	/// <summary>
	/// Recognises one fixed column name, using case-sensitive ordinal string comparison, and only
	/// when the direct parent is one of the three node types listed. The name is then marked as a
	/// built-in column.
	/// </summary>
	private static bool TryBindBuiltInColumn(FullyQualifiedNameNode aName)
	{
		if (aName.GetObjectName4()!=StringResolver.GetString(-322505900))
			return false;

		var lParent=aName.ParentNode;
		if (lParent is not (AssignmentNode2 or ExtendedStatement or FullTextSearchNode))
			return false;

		new ContextInfo(aName,ResolvedKind.BuiltInColumn,ContextType.Column,null);
		return true;
	}

	/// <summary>
	/// Collects matches from this one scope only. A declaration matches either directly, or through
	/// a child item called lName.Name. The item path applies when the name is unqualified or the
	/// declaration matches lName.ShiftedRight(). An item that needs qualification is skipped for an
	/// unqualified name. Zero matches returns false. One match is bound. For more, only the first
	/// two are compared.
	/// </summary>
	private bool TryBindInScope(INameNode aName,Scope aScope)
	{
		var lName   =aName.FullName2;
		var lMatches=new List<ContextInfo>();

		foreach (var lDeclaration in aScope.Declarations)
		{
			if (lDeclaration.Is(lName,Engine))
			{
				lMatches.Add(lDeclaration);
			}
			else if (!lName.HasParent() || lDeclaration.Is(lName.ShiftedRight(),Engine))
			{
				var lItem=lDeclaration.FindItem(lName.Name);
				if (lItem!=null && (!lItem.QualificationRequiredInReferences(true) || lName.HasParent()))
					lMatches.Add(lItem);
			}
		}

		switch (lMatches.Count)
		{
			case 0:
				return false;

			case 1:
				DefineReference(aName,lMatches[0].Type,Master,lMatches[0]);
				return true;

			default:
			{
				var lFirst =lMatches[0];
				var lSecond=lMatches[1];

				// When one match refers to the other, the entry holding the reference is chosen,
				// so a duplicate reached through two routes does not count as ambiguous.
				if (ReferenceEquals(lFirst.ReferenceTo,lSecond))
				{
					DefineReference(aName,lFirst.Type,Master,lFirst);
					return true;
				}

				if (ReferenceEquals(lSecond.ReferenceTo,lFirst))
				{
					DefineReference(aName,lSecond.Type,Master,lSecond);
					return true;
				}

				var lNode     =(AstNode)aName;
				var lPreferred=PickPreferredAlias(lMatches,lNode);
				if (lPreferred!=null)
				{
					DefineReference(aName,lPreferred.Type,Master,lPreferred);
					return true;
				}

				// True is still returned after logging, so callers stop searching outer scopes.
				LogAmbiguous(lName,lNode,InvalidReferenceType.Column,lMatches);
				return true;
			}
		}
	}

	/// <summary>
	/// Breaks a tie only between exactly two matches of different types, and only when the name
	/// sits directly in an OptionalClause2. For example, {TableColumn, ColumnAlias} becomes the
	/// ColumnAlias. Two matches of the same type, or three or more, return null.
	/// </summary>
	private static ContextInfo? PickPreferredAlias(List<ContextInfo> aMatches,AstNode aNode)
	{
		if (aMatches.Count!=2)
			return null;

		var lFirst =aMatches[0];
		var lSecond=aMatches[1];

		if (lFirst.Type==lSecond.Type)
			return null;

		if (aNode.ParentNode is OptionalClause2)
		{
			if (lFirst.Type==ContextType.ColumnAlias)
				return lFirst;

			if (lSecond.Type==ContextType.ColumnAlias)
				return lSecond;
		}

		return null;
	}

	/// <summary>
	/// Looks up the qualifier as a dataset, skipping column aliases. When no dataset is found and
	/// the qualifier has a single part, a general Scope.Find is tried. A found column records the
	/// dataset as its Parent. A column missing from a dataset alias is reported under the alias's
	/// name plus the column name. Everything else is reported under the full name.
	/// </summary>
	private void BindQualifiedColumn(FullyQualifiedNameNode aName)
	{
		var lName      =aName.FullName2;
		var lParentName=lName.ShiftedRight();
		var lDataset   =Scope.FindExceptColumnAlias(lParentName);

		if (lDataset==null && !lParentName.HasParent())
		{
			var lMatch=Scope.Find(lParentName);
			if (lMatch==null && MatchesReservedWord(lName.Name))
			{
				// The qualifier alone is rebound as a simple name, reusing aName's text range. The
				// result is accepted only if it is a table column, and only the current scope is
				// searched.
				var lIdentifier=new SimpleName(lParentName.Name,aName.TextRange);
				if (TryBindInScope(lIdentifier,Scope) && lIdentifier.Info.Type==ContextType.TableColumn)
				{
					aName.AssignInfo(lIdentifier.Info);
					return;
				}
			}

			var lItem=lMatch?.FindItem(lName.Name);
			if (lItem!=null)
			{
				DefineReference(aName,ContextType.Column,Master,lItem);
				return;
			}
		}

		if (lDataset!=null)
		{
			var lColumn=lDataset.FindItem(lName.Name);
			if (lColumn!=null)
			{
				DefineReference(aName,ContextType.Column,Master,lColumn).Parent=lDataset;
				return;
			}

			if (lDataset.Type==ContextType.DatasetAlias)
			{
				var lAliasName=lDataset.NameNode;
				if (lAliasName==null)
					throw new Exception(StringResolver.GetString(-322517577));

				LogUnknown(lAliasName.FullName2.AddChild(lName.Name),aName,InvalidReferenceType.Column);
				return;
			}
		}

		LogUnknown(lName,aName,InvalidReferenceType.Column);
	}

	/// <summary>
	/// A direct Scope.Find hit is bound with the default context type. Otherwise the scope chain is
	/// searched, and a miss is logged as an unknown unqualified column.
	/// </summary>
	private void BindIdentifier(SimpleName? aName)
	{
		if (aName==null)
			return;

		var lMatch=Scope.Find(aName.Name);
		if (lMatch!=null)
		{
			DefineReference(aName,default,Master,lMatch);
			return;
		}

		for (var lScope=Scope; lScope!=null; lScope=lScope.Parent)
		{
			if (TryBindInScope(aName,lScope))
				return;
		}

		LogUnknown(new FullyQualifiedName(aName.Name,false),aName,InvalidReferenceType.Column);
	}

	private void BindMergeClauses(ClauseListNode4 aNode)
	{
		foreach (SqlExpression v in aNode.Items)
			BindNode(v);

		foreach (SqlExpression v in aNode.OtherItems)
			BindNode(v);

		if (aNode.LeadItem!=null)
			BindNode(aNode.LeadItem);
	}

	/// <summary>
	/// Binds ELSE first, then every WHEN, then every THEN, and the operand last.
	/// </summary>
	private void BindTableDefinition(CaseExpression2 aCase)
	{
		BindNode(aCase.ElseExpression);
		aCase.WhenExpressions.ForEach(BindNode);
		aCase.ThenExpressions.ForEach(BindNode);
		BindNode(aCase.OperandExpression);
	}

	/// <summary>
	/// Data types hold no names to bind, so this method does nothing.
	/// </summary>
	private void BindNoOp(DataTypeReference aType)
	{
	}

	private void BindChainedAssignment(BinaryExpression2 aNode)
	{
		BindNode(aNode.Left);
		BindNode(aNode.Right);
	}

	private void BindUnaryOperand(UnaryExpression3 aNode)
	{
		BindNode(aNode.Operand);
	}

	private void BindPrintStatement(QuantifiedComparison aNode)
	{
		BindNode(aNode.Operand);
		BindQueryExpression(aNode.Subquery,false);
	}

	/// <summary>
	/// Built-in recognisers are tried first. A user function is then looked up only if the name is
	/// still unresolved, and a miss records no error here. The arguments, projected by
	/// SelectAznuFirst, are bound only on this path, because the built-in paths bind their own
	/// arguments.
	/// </summary>
	private void BindFunctionCallNode(QueryOptionsNode aCall)
	{
		if (TryBindBuiltInFunctionCall(aCall))
			return;

		if (TryBindBuiltInFunction(aCall))
			return;

		if (!aCall.Name.IsResolved)
		{
			var lObject=FindObjectByName(aCall.Name);
			if (lObject!=null)
				DefineReference(aCall.Name,ContextType.Function,aCall,lObject);
		}

		foreach (var v in aCall.Options.Select(LambdaCache.Shared.SelectAznuFirst))
			BindNode(v);
	}

	/// <summary>
	/// Matches one fixed upper-case name after ToUpperInvariant, so it ignores case. It changes the
	/// kind of the name's existing Info and binds a different projection of the options.
	/// </summary>
	private bool TryBindBuiltInFunction(QueryOptionsNode aCall)
	{
		if (aCall.Name.GetObjectName4().ToUpperInvariant()!=StringResolver.GetString(-322441939))
			return false;

		aCall.Name.Info.AssignKind(ResolvedKind.BuiltInFunction);

		foreach (var v in aCall.Options.Select(LambdaCache.Shared.SelectAznuSecond))
			BindNode(v);

		return true;
	}

	/// <summary>
	/// Needs an unqualified name found as written in BuiltInProcedures. For one fixed procedure
	/// that has exactly one non-null argument, the argument's Left is bound and its Right is
	/// registered as a parameter name. In all other cases every argument goes through
	/// BindArgumentValue. True is returned once the name is recognised.
	/// </summary>
	private bool TryBindSystemProcedure(ExecuteAsStatement aStatement)
	{
		var lName=aStatement.Options;
		if (lName.HasSchema() || !BaseTSqlSemanticEngine.BuiltInProcedures.Contains(lName.GetObjectName4()))
			return false;

		lName.ResolveObject(ResolvedKind.BuiltInProcedure,ContextType.Procedure);

		if (lName.FullName2.NameIs(StringResolver.GetString(-322464298)))
		{
			var lArguments=aStatement.Arguments;
			if (lArguments!=null && lArguments.Count==1 && lArguments[0]!=null)
			{
				var lArgument=lArguments[0];
				BindNode(lArgument.Left);
				lArgument.Right?.RegisterContext(ResolvedKind.ParameterName,ContextType.Parameter);
				return true;
			}
		}

		aStatement.Arguments.ForEach(BindArgumentValue);
		return true;
	}

	/// <summary>
	/// The full name, schema included, is uppercased before the lookup, and it must already be
	/// resolved before its kind is changed to built-in procedure. Arguments are bound as table
	/// references.
	/// </summary>
	private bool TryBindBuiltInProcedure(ExecuteAsStatement aStatement)
	{
		var lName=$"{aStatement.Options.FullName2}".ToUpperInvariant();
		if (!BaseTSqlSemanticEngine.BuiltInProcedures.Contains(lName))
			return false;

		if (!aStatement.Options.IsResolved)
			return false;

		aStatement.Options.Info.AssignKind(ResolvedKind.BuiltInProcedure);
		aStatement.Arguments.ForEach(BindTableReference);
		return true;
	}

	/// <summary>
	/// Compares the name, ignoring case, with one fixed word.
	/// </summary>
	private static bool MatchesReservedWord(string aName)
	{
		return Util.ExtensionsMethods.EqInsensitive(aName,StringResolver.GetString(-322667982).AsSpan());
	}

	/// <summary>
	/// The four helpers are tried in order and the first that returns true claims the call. Only
	/// then is the uppercased name checked against BuiltInFunctions, so a lower-case call still
	/// matches an upper-case entry.
	/// </summary>
	private bool TryBindBuiltInFunctionCall(QueryOptionsNode aCall)
	{
		var lName=aCall.Name.GetObjectName4().ToUpperInvariant();

		if (TryBindFunctionCall(this,aCall))
			return true;

		if (TryBindColumnType(this,aCall))
			return true;

		if (TryBindColumnReference(this,aCall))
			return true;

		if (TryBindDeclaration(this,aCall))
			return true;

		if (!BaseTSqlSemanticEngine.BuiltInFunctions.Contains(lName))
			return false;

		new ContextInfo(aCall.Name,ResolvedKind.Function,ContextType.Function,aCall);
		aCall.Options.Select(LambdaCache.Shared.SelectAznuThird).ForEach(BindNode);
		return true;
	}

	/// <summary>
	/// Only unqualified names are considered; the uppercased name must appear in the parameterless
	/// built-in set.
	/// </summary>
	private bool TryBindParameterlessFunction(FullyQualifiedNameNode aName)
	{
		if (aName.HasSchema())
			return false;

		var lName=aName.GetObjectName4().ToUpperInvariant();
		if (!BaseTSqlSemanticEngine.BuiltInParameterlessFunctions.Contains(lName))
			return false;

		aName.ResolveObject(ResolvedKind.BuiltInParameterlessFunction,ContextType.Function);
		return true;
	}

	/// <summary>
	/// Binds Left, then the optional Operator query, then each operand in order.
	/// </summary>
	private void BindProcedureCall(NegatableConditionNode aNode)
	{
		BindNode(aNode.Left);

		if (aNode.Operator!=null)
			BindQueryExpression(aNode.Operator,false);

		foreach (SqlExpression v in aNode.Operands)
			BindNode(v);
	}

	private void BindBetweenNode(TernaryExpression aNode)
	{
		BindNode(aNode.Condition);
		BindNode(aNode.ThenBranch);
		BindNode(aNode.ElseBranch);
	}

	private void BindPairExpression(BinaryPredicateNode aNode)
	{
		BindNode(aNode.LeftOperand);
		BindNode(aNode.RightOperand);
	}

	/// <summary>
	/// A null list is skipped; each table source is bound in order.
	/// </summary>
	private void BindSelectItems(TableSourceList? aList)
	{
		if (aList==null)
			return;

		foreach (TableSourceNode v in aList.TableSources)
			BindTableSource(v);
	}

	/// <summary>
	/// Cross joins and both APPLY forms have no Target, so only their two sides are bound. The four
	/// outer and inner joins bind Target after both sides. Any other join type throws.
	/// </summary>
	private void BindTableJoin(ContextMergeNode aJoin)
	{
		switch (aJoin.Modifier.GetJoinType())
		{
			case TableJoinType.CrossApply:
			case TableJoinType.CrossJoin:
			case TableJoinType.OuterApply:
				BindTableSource(aJoin.Left);
				BindTableSource(aJoin.Right);
				return;

			case TableJoinType.FullOuterJoin:
			case TableJoinType.InnerJoin:
			case TableJoinType.LeftOuterJoin:
			case TableJoinType.RightOuterJoin:
				BindTableSource(aJoin.Left);
				BindTableSource(aJoin.Right);
				BindNode(aJoin.Target);
				return;

			default:
				throw new ArgumentOutOfRangeException();
		}
	}
}
