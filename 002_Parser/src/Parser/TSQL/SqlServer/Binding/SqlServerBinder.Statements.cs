/*
 * Walks the statement nodes of a SQL Server script and attaches name-resolution context to the
 * names inside them. Each Bind method handles one node kind. It resolves simple names or qualified
 * object names, and hands nested expressions to BindNode and nested statements to
 * BindStatementBody. Binders for statements that change a table first resolve the target object
 * and declare it in the current Scope if it is missing. They then bind column names against that
 * target's items. Some methods set Scope from the node or push one with DeclareObjectAndEnterScope
 * and pop it afterwards, and option switches throw ArgumentOutOfRangeException on any enum value
 * they do not list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

namespace Parser.TSQL.SqlServer.Binding;

public partial class SqlServerBinder:BaseBinder
{
	/// <summary>
	/// Resolves the login name, then the Windows clause, then each option in order; a null
	/// statement is ignored.
	/// </summary>
	void BindCreateLogin(CreateStatementNode a)
	{
		if(a == null) return;
		ResolveSimpleName(a.Name);
		BindCreateLoginWindowsClause(a.Body);
		a.Arguments.ForEach(BindCreateLoginOption);
	}

	void BindCreateLoginOption(CreateLoginNode a)
	{
		if(a == null) return;

		// Options that carry only literals bind nothing; each remaining kind binds its own slot
		// (PrimaryOption, SecondaryOption or TertiaryOption), so moving an option to another
		// property means changing this mapping.
		switch(a.GetLoginType())
		{
			case CreateLoginType.CheckExpiration:
			case CreateLoginType.CheckPolicy:
			case CreateLoginType.Password:
				break;
			case CreateLoginType.Credential:
				ResolveSimpleName(a.NameExpression);
				break;
			case CreateLoginType.DefaultDatabase:
				BindNode(a.PrimaryOption);
				break;
			case CreateLoginType.DefaultLanguage:
				BindNode(a.SecondaryOption);
				break;
			case CreateLoginType.Sid:
				BindNode(a.TertiaryOption);
				break;
			default:
				// A CreateLoginType value not listed here throws, so every new login option kind
				// needs a case.
				throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// ThenBody and ElseBody are resolved before the clause list, and null entries in the list are
	/// skipped rather than thrown on.
	/// </summary>
	void BindCreateLoginWindowsClause(PairedBodyNode a)
	{
		if(a == null) return;
		ResolveSimpleName(a.ThenBody);
		ResolveSimpleName(a.ElseBody);
		a.Clauses.ForEach(b =>
		{
			if(b == null) return;
			switch(b.GetOptionType())
			{
				case CreateLoginWindowsOptionType.DefaultDatabase:
					ResolveSimpleName(b.PrimaryOption);
					break;
				case CreateLoginWindowsOptionType.DefaultLanguage:
					ResolveSimpleName(b.SecondaryOption);
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		});
	}

	/// <summary>
	/// Resolves the table, TableOptions as a column, TableComment as a filter, each column name,
	/// then the options through BindStatisticsOption, which BindUpdateStatistics shares.
	/// </summary>
	void BindCreateStatistics(TableDefinitionStatement2 a)
	{
		if(a == null) return;
		ResolveSimpleName(a.TableName);
		ResolveColumn(a.TableOptions);
		BindWhereClause(a.TableComment);
		a.Columns.ForEach(ResolveSimpleName);
		a.Indexes.ForEach(BindStatisticsOption);
	}

	void BindCreateUser(CreateUserTypeStatement a)
	{
		if(a == null) return;
		ResolveSimpleName(a.Name);
		// Four source kinds share the DefaultValue slot, WindowsPrincipal resolves two names and
		// WithoutLogin none; BaseType is resolved afterwards for every kind.
		switch(a.GetUserTypeKind())
		{
			case CreateUserType.WithoutLogin:
				break;
			case CreateUserType.FromAsymmetricKey:
			case CreateUserType.FromCertificate:
			case CreateUserType.FromExternalProvider:
			case CreateUserType.FromLogin:
				ResolveSimpleName(a.DefaultValue);
				break;
			case CreateUserType.WindowsPrincipal:
				ResolveSimpleName(a.CheckValue);
				ResolveSimpleName(a.Extra);
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
		ResolveSimpleName(a.BaseType);

		a.Members.ForEach(BindCreateUserOption);
	}

	void BindCreateUserOption(CreateUserNode a)
	{
		// A null node is not skipped here: the null-conditional gives a null switch value, which
		// matches no case and reaches the throw.
		switch(a?.GetCreateUserOptionType())
		{
			case CreateUserOptionType.AllowEncryptedValueModifications:
			case CreateUserOptionType.Password:
			case CreateUserOptionType.Sid:
				break;
			case CreateUserOptionType.DefaultLanguage:
				ResolveSimpleName(a.Password);
				break;
			case CreateUserOptionType.DefaultSchema:
				ResolveSimpleName(a.Principal);
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// FirstPart is always resolved; the later parts are resolved only when present.
	/// </summary>
	void BindColumnConstraint(AlterRoleStatement a)
	{
		ResolveSimpleName(a.FirstPart);
		if(a.SecondPart != null)
			ResolveSimpleName(a.SecondPart);
		if(a.ThirdPart != null)
			ResolveSimpleName(a.ThirdPart);
		if(a.FourthPart != null)
			ResolveSimpleName(a.FourthPart);
	}

	/// <summary>
	/// The grantor is optional; every grantee in the list is looked up by full name.
	/// </summary>
	void BindOwnerClause(PrivilegeStatement3 a)
	{
		if(a.Grantor != null)
			FindObjectByName(a.Grantor);
		foreach(FullyQualifiedNameNode c in a.Grantees)
		{
			FindObjectByName(c);
		}
	}

	void BindTargetClause(GrantStatement3 a)
	{
		if(a.Grantee != null)
			FindObjectByName(a.Grantee);
		foreach(FullyQualifiedNameNode c in a.Grantees)
		{
			FindObjectByName(c);
		}
	}

	void BindRangeBoundary(TwoBranchStatement a)
	{
		if(a == null) return;
		ResolveSimpleName(a.ThenStatement);
		ResolveSimpleName(a.ElseStatement);
	}

	/// <summary>
	/// The index name is resolved as the target, and the table name is then defined as a
	/// TableColumn reference to that target's context.
	/// </summary>
	void BindNamedDeclaration(AlterIndexStatement a)
	{
		ContextInfo x = ResolveTargetReference(a.IndexName,a);
		DefineReference(a.TableName,ContextType.TableColumn,a,x);
	}

	/// <summary>
	/// Each sequence option value is bound only when the parser filled it in, so absent options are
	/// skipped.
	/// </summary>
	void BindGrant(ConstraintListStatement a)
	{
		FindObjectByName(a.Table);
		foreach(SequenceOptions option in a.Constraints)
		{
			if(option.CacheSize is not null)
			{
				BindNode(option.CacheSize);
			}

			if(option.StartValue is not null)
			{
				BindNode(option.StartValue);
			}

			if(option.MaxValue is not null)
			{
				BindNode(option.MaxValue);
			}

			if(option.MinValue is not null)
			{
				BindNode(option.MinValue);
			}

			if(option.Increment is not null)
			{
				BindNode(option.Increment);
			}

			if(option.CycleOption is not null)
			{
				BindNode(option.CycleOption);
			}
		}
	}

	void BindExecuteAs(SchemaTransferStatement a)
	{
		FindObjectByName(a.TargetName);
	}

	/// <summary>
	/// Set options are bound before the statements of the block.
	/// </summary>
	void BindAtomicBlock(StatementAndBlockNode a)
	{
		a.Blocks.ForEach(BindAtomicSetOption);
		a.Statements.ForEach(BindStatementBody);
	}

	void BindAtomicSetOption(SetOptionsStatement a)
	{
		switch(a.GetAtomicSetOption())
		{
			case AtomicSetOptionType.Language:
				BindNode(a.Name);
				break;
			case AtomicSetOptionType.DateFirst:
				BindNode(a.Language);
				break;
			case AtomicSetOptionType.DateFormat:
			case AtomicSetOptionType.DelayedDurability:
			case AtomicSetOptionType.TransactionIsolationLevel:
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	void BindUpdateStatistics(ContainerStatement a)
	{
		ResolveColumn(a.TargetName);
		a.Parameters.ForEach(ResolveSimpleName);
		a.Arguments.ForEach(BindStatisticsOption);
	}

	/// <summary>
	/// Flag-only options have no expression; each valued option binds a different slot of the node.
	/// </summary>
	void BindStatisticsOption(StatisticsNode a)
	{
		switch(a.GetStatisticsOption())
		{
			case StatisticsOptionType.AutoDrop:
			case StatisticsOptionType.FullScan:
			case StatisticsOptionType.NoRecompute:
			case StatisticsOptionType.Incremental:
				break;
			case StatisticsOptionType.Sample:
				BindNode(a.Secondary);
				break;
			case StatisticsOptionType.StatsStream:
				BindNode(a.Extra);
				break;
			case StatisticsOptionType.MaxDop:
				BindNode(a.Primary);
				break;
			case StatisticsOptionType.RowCount:
				BindNode(a.ExtraValue);
				break;
			case StatisticsOptionType.PageCount:
				BindNode(a.Value);
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// Scope is taken from the node first, so the target lookup and the WITH binding run in the
	/// statement's own scope.
	/// </summary>
	void BindInsertValues(FlaggedStatement5 a)
	{
		Scope = a.Scope;
		ContextInfo x = FindObjectByName(a.Target);
		BindWithClause(a.Source);
		if(x!=null)
		{
			AssignmentNode2[] xItems = a.Source.SelectClause.Body.Query.SelectClause.Nodes
				.ToArray();
			// Target items are paired with select-list items by position only when the counts are
			// equal; for example, 3 target items and 3 select items link item 0 to item 0, while 3
			// against 2 links none.
			if(x.Items.Count == xItems.Length)
			{
				int i = 0;
				foreach(ContextInfo y in x.Items)
				{
					AssignmentNode2 z = xItems[i];
					// An aliased select item links to the alias's end reference; otherwise only a
					// resolved, non-star qualified name is linked, and any other item is left
					// unlinked while i still advances to keep positions aligned.
					if(z.Target!=null)
					{
						y.MakeReferenceTo(z.Target.Info.EndReference);
					}
					else if(z.Value is FullyQualifiedNameNode {IsResolved:true,IsStar:false} value)
					{
						y.MakeReferenceTo(value.Info.EndReference);
					}
					i++;
				}
			}
		}
	}

	/// <summary>
	/// Binds the body, then Close, then Open.
	/// </summary>
	void BindCursorOptions(DelimitedStatement a)
	{
		BindNode(a.Body);
		BindNode(a.Close);
		BindNode(a.Open);
	}

	void BindSetValue(CheckpointStatement a)
	{
		BindNode(a.Content);
	}

	/// <summary>
	/// CTEs are bound first so the source can refer to them; two trigger-table names pointing at
	/// the source's context are declared before the clauses, so later expressions can resolve them.
	/// </summary>
	void BindCreateView(MergeStatement8 a)
	{
		BindCteList(a.Target);
		ContextInfo b = FindObjectByName(a.Source);
		DeclareTriggerEvent(StringResolver.GetString(-322667777),b,a);
		DeclareTriggerEvent(StringResolver.GetString(-322667794),b,a);
		BindObjectReference(a.Source,a.Subquery);
		BindTopClause(a.WhenMatched);
		BindTableSource(a.Predicate);
		BindNode(a.Alias);
		BindDerivedTable(a.Ordering);
		BindOptionClause(a.QueryOption);
		BindDeclaredColumns(a.WhenNotMatched);
		// Each WHEN clause binds its column assignments against the source context b.
		foreach(MergeWhenClause item in a.Actions)
		{
			BindCommonTableExpression(item,b);
		}
	}

	/// <summary>
	/// Looks in the current scope first and falls back to a lookup by name; a TableReference is
	/// declared and the node linked only when the object is found, otherwise an unknown object is
	/// logged.
	/// </summary>
	void BindObjectReference(FullyQualifiedNameNode a,SimpleName b)
	{
		if(a == null) return;
		ContextInfo c = Scope.Find((INameNode)a);
		if(c == null)
			c = FindObjectByName(a);
		ContextInfo d = null;
		if(c != null)
		{
			d = Scope.Declare((IFullName)a,ContextType.TableReference,a);
			a.Info?.MakeReferenceTo(c);
		}
		else
		{
			LogUnknown(a.FullName2,a,InvalidReferenceType.Object);
		}
		if(b == null) return;
		// The alias is declared even when the object was not found, in which case it references
		// null.
		Scope.Declare((INameNode)b,ContextType.TableAlias,null).MakeReferenceTo(d);
	}

	void BindDeclaredColumns(WithOptions a)
	{
		if(a == null) return;
		foreach(TableHintClause item in a.Elements)
		{
			BindMergeAction(item);
		}
	}

	/// <summary>
	/// Binds the then and else actions, the column assignments of matched and not-matched actions
	/// against b, and finally the condition clause.
	/// </summary>
	void BindCommonTableExpression(MergeWhenClause a,ContextInfo b)
	{
		BindNode(a.ThenAction);
		BindNode(a.ElseAction);
		foreach(MergeAction item in a.MatchedActions)
		{
			BindTableValueConstructor(item,b);
		}
		foreach(MergeAction item in a.NotMatchedActions)
		{
			BindTableValueConstructor(item,b);
		}
		BindIndexHints(a.Condition,b);
	}

	/// <summary>
	/// Column names are resolved against the target b before the actions are bound generically.
	/// </summary>
	void BindIndexHints(MergeNotMatchedClause a,ContextInfo b)
	{
		if(a == null) return;
		foreach(FullyQualifiedNameNode item in a.Columns)
		{
			BindColumnReference(item,b);
		}
		BindAllNodes(a.Actions);
	}

	void BindTableValueConstructor(MergeAction a,ContextInfo b)
	{
		if(a == null) return;
		foreach(AssignmentNode5 item in a.Actions)
		{
			BindTableValueRow(item,b);
		}
	}

	/// <summary>
	/// The assignment target is resolved against the target context; the value goes through generic
	/// binding.
	/// </summary>
	void BindTableValueRow(AssignmentNode5 a,ContextInfo b)
	{
		BindColumnReference(a.Target,b);
		BindNode(a.Value);
	}

	void BindMergeAction(TableHintClause a)
	{
		if(a == null) return;
		ResolveSimpleName(a.Source);
		BindAllNodes(a.FirstItems);
		BindAllNames(a.HintList);
	}

	void BindOptionClause(OptionClause a)
	{
		if(a == null) return;
		foreach(QueryOptionNode option in a.Options)
		{
			BindQueryOption(option);
		}
	}

	/// <summary>
	/// A Hint option binds its hint node; a Label has nothing to resolve.
	/// </summary>
	void BindQueryOption(QueryOptionNode a)
	{
		switch(a.GetOptionType())
		{
			case QueryOptionType.Hint:
				BindQueryHint(a.SecondChild);
				break;
			case QueryOptionType.Label:
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	void BindQueryHint(QueryOptionsNode2 a)
	{
		BindNode(a.Top);
	}

	/// <summary>
	/// Declares a DerivedTable entry under a resolved string name with no items, then binds each
	/// column alias.
	/// </summary>
	void BindDerivedTable(MultiListNode a)
	{
		if(a == null) return;
		ResolveSimpleName(a.Lead);
		BindTableAlias(a);
		Scope.Declare(StringResolver.GetString(-322667808),ContextType.DerivedTable,null);
		foreach(AssignmentNode2 item in a.FirstItems)
		{
			BindAliasedColumn(item,ContextType.ColumnAlias);
		}
	}

	/// <summary>
	/// Passes null, so the declared alias receives no column items.
	/// </summary>
	void BindDerivedTableScope(MultiListNode a)
	{
		BindDerivedTableScope(a,null);
	}

	/// <summary>
	/// The declared alias copies the items of b, so a column qualified by this alias name resolves
	/// to the target's columns.
	/// </summary>
	void BindDerivedTableScope(MultiListNode a,ContextInfo b)
	{
		if(a == null) return;
		ResolveSimpleName(a.Lead);
		BindTableAlias(a);
		ContextInfo c = Scope.Declare(StringResolver.GetString(-322667794),ContextType.TableAlias,null);
		if(b != null)
			c.AddItems(b.Items);
		foreach(AssignmentNode2 item in a.FirstItems)
		{
			BindAliasedColumn(item,ContextType.ColumnAlias);
		}
	}

	/// <summary>
	/// Message, State and Argument are bound as expressions; Code and Detail are resolved as simple
	/// names.
	/// </summary>
	void BindOutputClause(RaiseErrorStatement a)
	{
		BindNode(a.Message);
		BindNode(a.State);
		ResolveSimpleName(a.Code);
		BindNode(a.Argument);
		ResolveSimpleName(a.Detail);
	}

	void BindConditionalBlocks(BlockStatement a)
	{
		a.Body.ForEach(BindStatementBody);
		a.Handler.ForEach(BindStatementBody);
	}

	void BindTableReferences(DropStatement a)
	{
		// Each drop target is resolved as a runtime object of Table type.
		a.DropTargets.ForEach(b => ResolveNameAs(b,ResolvedKind.RuntimeObject,ContextType.Table));
	}

	/// <summary>
	/// Each DROP INDEX item names the index (Start) ON its table (End): the table is resolved, and
	/// the index name is linked to the table's item of that name when the table holds one.
	/// </summary>
	void BindBatchStatement(DropIndexStatement a)
	{
		foreach (RangeNode item in a.Items)
		{
			if (item.End == null) continue;
			ContextInfo table = ResolveObjectReference(item.End, ContextType.Table, a);
			if (item.Start != null && table?.FindItem(item.Start.GetObjectName4()) is { } index)
			{
				DefineReference(item.Start, ContextType.Index, a, index);
			}
		}
	}

	/// <summary>
	/// The cursor name is linked only when the scope entry it finds is a Cursor; any other result
	/// leaves it unlinked without logging.
	/// </summary>
	void BindFetchCursor(FetchStatement a)
	{
		if(a.CursorExpression!=null)
		{
			ContextInfo b = Scope.Find((INameNode)a.CursorExpression);
			if(b != null&&b.Type == ContextType.Cursor)
			{
				DefineReference(a.CursorExpression,ContextType.Cursor,a,b);
			}
		}

		// Each INTO variable is resolved by simple name.
		foreach(SimpleName variableName in a.Variables)
		{
			ResolveSimpleName(variableName);
		}
	}

	/// <summary>
	/// Same rule as fetch: the name is linked only to a Cursor entry found in scope.
	/// </summary>
	void BindCloseCursor(ComparisonStatement a)
	{
		ContextInfo b = Scope.Find((INameNode)a.Left);
		if(b != null&&b.Type == ContextType.Cursor)
		{
			DefineReference(a.Left,ContextType.Cursor,a,b);
		}
	}

	void BindDeallocateCursor(FlaggedStatement2 a)
	{
		ContextInfo b = Scope.Find((INameNode)a.Body);
		if(b != null&&b.Type == ContextType.Cursor)
		{
			DefineReference(a.Body,ContextType.Cursor,a,b);
		}
	}

	void BindOpenCursor(NegatableStatement a)
	{
		ContextInfo b = Scope.Find((INameNode)a.Body);
		if(b != null&&b.Type == ContextType.Cursor)
		{
			DefineReference(a.Body,ContextType.Cursor,a,b);
		}
	}

	/// <summary>
	/// The index name is declared first; if the table cannot be resolved, the index is not
	/// registered as a sub-object and no key column is bound.
	/// </summary>
	void BindCreateIndex(CreateIndexStatement4 a)
	{
		DefineDeclaration(a.KeyLength,ContextType.Index,a);
		ContextInfo info = ResolveTargetReference(a.FillFactor,a);

		if(info == null)
			return;

		Context.DeclareSubObject(info.Name,a.KeyLength.ObjectIdentifier,ContextType.Index);

		// Key columns are matched by name against the table's items; null entries and names with
		// no match are skipped.
		foreach(ConstraintEntry entry in a.KeyColumns)
		{
			INameNode b = entry.Constraint;
			if(b==null) continue;
			ContextInfo c = info.FindItem(b.FullName2.Name);
			if(c != null)
			{
				DefineReference(b,ContextType.TableColumn,a,c);
			}
		}
	}

	/// <summary>
	/// Each name is resolved as a synonym reference with the trigger node as owner.
	/// </summary>
	void BindVariableReferences(TriggerStatement a)
	{
		foreach(FullyQualifiedNameNode item in a.Statements)
		{
			ResolveSynonymReference(item,a);
		}
	}

	void BindSequenceReferences(TriggerStatement4 a)
	{
		foreach(FullyQualifiedNameNode item in a.Statements)
		{
			ResolveSynonymReference(item,a);
		}
	}

	/// <summary>
	/// Scope is set from the node before the bodies are bound, so their names resolve inside the
	/// trigger's scope.
	/// </summary>
	void BindTriggerScope(CreateTriggerStatement a)
	{
		Scope = a.Scope;
		BindStatementBodies(a.BodyStatements);
	}

	/// <summary>
	/// try/finally guarantees PopScope runs even if event binding throws, for example on an unknown
	/// event type.
	/// </summary>
	void BindTrigger(CreateTriggerStatement a)
	{
		DeclareObjectAndEnterScope((IFullName)a.Name,a,ContextType.Trigger);
		try
		{
			BindTriggerEvents(a,Engine);
		}
		finally
		{
			PopScope();
		}
	}

	void BindTriggerEvents(CreateTriggerStatement a,ISemanticSqlEngine b)
	{
		// Only object triggers declare trigger tables; other trigger kinds and an unresolved
		// target stop here.
		if(a.GetTriggerOnType() != TriggerOnType.Object) return;

		ContextInfo c = ResolveTargetReference(a.Owner,a);
		if(c == null)
			return;
		// The set removes duplicates: Insert adds the first name, Update adds both, Delete adds
		// the second, so Insert plus Update declares two names, not three.
		HashSet<string> ss = new HashSet<string>();

		foreach(TriggerEvent2 item in a.Attributes)
		{
			switch(item.GetEventType())
			{
				case TriggerEventType.Insert:
					ss.Add(StringResolver.GetString(-322667777));
					break;
				case TriggerEventType.Update:
					ss.Add(StringResolver.GetString(-322667794));
					ss.Add(StringResolver.GetString(-322667777));
					break;
				case TriggerEventType.Delete:
					ss.Add(StringResolver.GetString(-322667794));
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		foreach(string item in ss)
		{
			DeclareTriggerEvent(item,c,a);
		}
	}

	void DeclareTriggerEvent(string a,ContextInfo b,AstNode c)
	{
		// Each name becomes a TriggerTable pointing at the target context and requires full
		// qualification.
		ContextInfo d = Scope.Declare(a,ContextType.TriggerTable,null);
		d.MakeReferenceTo(b);
		d.RequireFullQualification();
	}

	void BindAlterObject(CompoundStatement2 a)
	{
		ResolveTargetReference(a.Header,a);
	}

	/// <summary>
	/// The target is resolved first; the scope entered for the synonym is popped at once, so only
	/// the declaration remains.
	/// </summary>
	void BindObjectDeclaration(CreateSynonymStatement a)
	{
		ResolveColumn(a.TargetName);
		DeclareObjectAndEnterScope((IFullName)a.SynonymName,a,ContextType.Synonym);
		PopScope();
	}

	/// <summary>
	/// The transaction name is optional; when present it is resolved as a TransactionName, and the
	/// same rule holds for the next four methods.
	/// </summary>
	void BindBeginTransaction(SingleChildStatement5 a)
	{
		if(a.Child is null)
			return;
		BaseContextManager.ResolveAs(a.Child,ResolvedKind.TransactionName,ContextType.Transaction);
	}

	void BindCommitTransaction(PrintStatement a)
	{
		if(a.Expression is null) return;
		BaseContextManager.ResolveAs(a.Expression,ResolvedKind.TransactionName,ContextType.Transaction);
	}

	void BindRollbackTransaction(CommitTransaction a)
	{
		if(a.Name is null) return;
		BaseContextManager.ResolveAs(a.Name,ResolvedKind.TransactionName,ContextType.Transaction);
	}

	void BindSaveTransaction(BoolOptionStatement a)
	{
		if(a.Option is null)
			return;
		BaseContextManager.ResolveAs(a.Option,ResolvedKind.TransactionName,ContextType.Transaction);
	}

	void BindDistributedTransaction(SingleExpressionStatement3 a)
	{
		if(a.Expression is null) return;
		BaseContextManager.ResolveAs(a.Expression,ResolvedKind.TransactionName,ContextType.Transaction);
	}

	/// <summary>
	/// The jump target is linked only when the scope entry found is a Label, and it is recorded as
	/// a DataLabel reference.
	/// </summary>
	void BindGoto(ExpressionStatement3 a)
	{
		ContextInfo x = Scope.Find(a.Value.FullName2);
		if(x != null&&x.Type == ContextType.Label)
			DefineReference(a.Value,ContextType.DataLabel,a,x);
	}

	void BindExecute(ExecuteAsStatement a)
	{
		if(a == null) return;
		if(a.Principal!=null)
			ResolveSimpleName(a.Principal);

		ContextInfo procedureInfo = null;

		// The two built-in checks run first; if either succeeds it has already bound the
		// arguments, so the method returns without a procedure lookup.
		if(a.Options != null)
		{
			if(BindBuiltinProcedure(a)) return;
			if(TryBindBuiltInProcedure(a)) return;
			procedureInfo = FindObjectByName(a.Options);
			if(procedureInfo != null)
			{
				DefineReference(a.Options,ContextType.Procedure,a,procedureInfo);
			}
			else if(!a.Options.IsResolved)
			{
				new ContextInfo(a.Options,ResolvedKind.Unknown,ContextType.Procedure,null);
			}
		}

		// Arguments are bound even when procedureInfo is null; named arguments are then marked
		// unknown.
		foreach(FlaggedPairNode4 argument in a.Arguments)
		{
			BindProcedureParameter(procedureInfo,argument);
		}
		// An unresolved destination gets an Unknown ContextInfo of Query type.
		if(a.Destination != null&&!a.Destination.IsResolved)
		{
			new ContextInfo(a.Destination,ResolvedKind.Unknown,ContextType.Query,null);
		}
	}

	bool TryBindBuiltInProcedure(ExecuteAsStatement a)
	{
		FullyQualifiedNameNode b = a.Options;
		// Only unqualified names found in BuiltInProcedureNames count as built-in.
		if(!b.HasSchema()&&BaseTSqlSemanticEngine.BuiltInProcedureNames.Contains(b.GetObjectName4()))
		{
			b.ResolveObject(ResolvedKind.BuiltInProcedure,ContextType.Procedure);

			// For one built-in name the argument's Right is registered as a parameter name without
			// lookup; for the other built-ins every argument goes through BindSetNode.
			if(b.FullName2.NameIs(StringResolver.GetString(-322464298)))
			{
				foreach(FlaggedPairNode4 item in a.Arguments)
				{
					BindNode(item.Left);
					item.Right?.RegisterContext(ResolvedKind.ParameterName,ContextType.Parameter);
				}
			}
			else
			{
				a.Arguments.ForEach(BindSetNode);
			}
			return true;
		}
		return false;
	}

	void BindProcedureParameter(ContextInfo a,FlaggedPairNode4 b)
	{
		// A named argument is looked up among the procedure's parameters; if the procedure or the
		// parameter is missing, an unresolved name is marked Unknown.
		if(b.Right != null)
		{
			ContextInfo c = a?.FindParameter(b.Right.Name);
			if(c != null)
			{
				DefineReference(b.Right,ContextType.Parameter,b,c);
			}
			else if(!b.Right.IsResolved)
			{
				new ContextInfo(b.Right,ResolvedKind.Unknown,ContextType.Parameter,null);
			}
		}
		// The argument value is always bound, named or not.
		BindNode(b.Left);
	}

	void BindWhile(ConditionalStatement7 a)
	{
		BindNode(a.Condition);
		BindStatementBody(a.ThenStatement);
	}

	void BindMerge(DeleteStatement a)
	{
		if(a.Target != null)
			BindCteList(a.Target);
		ContextInfo b;
		// With this clause present, the join list is bound first so FromClause can resolve against
		// it and its Info becomes the target; otherwise the target is resolved directly, falling
		// back to a procedure reference.
		if(a.OutputIntoClause != null)
		{
			BindJoinList(a.OutputIntoClause);
			ResolveColumn(a.FromClause);
			b = a.FromClause.Info;
		}
		else
		{
			b = FindOrDeclareContext(a.FromClause,a);
		}
		if(b == null) return;
		// The target is declared only when its name is not already in scope, so it is never
		// declared twice.
		if(FindScopedInfo(b.Name) == null)
			Scope.Declare(b);
		BindTopClause(a.WithClause);
		if(a.ReturningClause != null)
			BindWhereClause(a.ReturningClause);
		BindOptionClause(a.QueryOptions);
		// The final list is bound with the target's items copied onto an alias.
		BindDerivedTableScope(a.WhereCurrentOf,b);
	}

	/// <summary>
	/// Binds a filter either as an expression or as a cursor name.
	/// </summary>
	void BindWhereClause(WhereClause2 a)
	{
		if(a == null) return;
		switch(a.GetWhereType())
		{
			case WhereType.Expression:
				BindNode(a.Expression);
				break;
			case WhereType.CurrentOfCursor:
				ResolveSimpleName(a.Extra);
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	void BindUpdate(UpdateStatement2 a)
	{
		// CTEs and joins are bound before the target so the target name can resolve to them.
		if(a.Sources != null)
			BindCteList(a.Sources);
		if(a.Return != null)
			BindJoinList(a.Return);
		ContextInfo b = ResolveTargetReference(a.Filter,a);
		if(b == null) return;
		if(FindScopedInfo(b.Name) == null)
			Scope.Declare(b);
		foreach(UpdateSetItemNode item in a.Hints)
		{
			BindUpdateSetItem(item,b);
		}
		if(a.Values != null)
			BindWhereClause(a.Values);
		// The last list is bound with two trigger-table aliases carrying the target's columns.
		BindInsertedDeletedScope(a.OrderBy,b);
	}

	/// <summary>
	/// Method-call items are bound as function calls; operator items resolve the column against the
	/// target and then bind the value.
	/// </summary>
	void BindUpdateSetItem(UpdateSetItemNode a,ContextInfo b)
	{
		switch(a.GetUpdateSetItemType())
		{
			case UpdateSetItemType.MethodCall:
				BindFunctionCall(a.Target);
				break;
			case UpdateSetItemType.Operator:
				BindColumnReference(a.Value,b);
				BindUpdateSetValue(a.Expression,b);
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// Child names are matched against the target first; generic binding afterwards sees those
	/// names as resolved.
	/// </summary>
	void BindUpdateSetValue(SqlExpression a,ContextInfo b)
	{
		ResolveChildNames(a,b);
		BindNode(a);
	}

	/// <summary>
	/// Only unresolved, unqualified names are tried, first in b's items and then in the items of
	/// b.EndReference; for example, with a target having column qty, the name qty in qty + 1
	/// becomes a ColumnReference.
	/// </summary>
	void ResolveChildNames(AstNode a,ContextInfo b)
	{
		if(a == null||b == null) return;
		foreach(FullyQualifiedNameNode name in a.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>().ToArray())
		{
			if(name.IsResolved||name.HasSchema()) continue;
			ContextInfo c = b.FindItem(name.FullName2.Name) ?? b.EndReference?.FindItem(name.FullName2.Name);
			if(c != null)
			{
				DefineReference(name,ContextType.ColumnReference,Master,c);
			}
		}
	}

	/// <summary>
	/// Each unresolved, unqualified name is linked to the first context in b whose name matches;
	/// accepts is linked; an empty array returns at once.
	/// </summary>
	void ResolveChildNamesInList(AstNode a,ContextInfo[] b)
	{
		if(a == null||b.Length == 0) return;
		FullyQualifiedNameNode[] names = a.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>().ToArray();
		foreach(FullyQualifiedNameNode name in names)
		{
			if(name.IsResolved||name.HasSchema()) continue;
			ContextInfo c = b.FirstOrDefault(x => MatchesName(x, name));
			if(c != null)
			{
				DefineReference(name,ContextType.ColumnReference,Master,c);
			}
		}
	}

	/// <summary>
	/// Resolved names are skipped and qualified names go to ResolveColumn; an unqualified name is
	/// tried in the target, then its end reference, and only then in ResolveColumn.
	/// </summary>
	void BindColumnReference(FullyQualifiedNameNode a,ContextInfo b)
	{
		if(a == null||a.IsResolved) return;
		if(a.HasSchema())
		{
			ResolveColumn(a);
			return;
		}
		ContextInfo c = b?.FindItem(a.FullName2.Name) ?? b?.EndReference?.FindItem(a.FullName2.Name);
		if(c != null)
		{
			DefineReference(a,ContextType.ColumnReference,Master,c);
			return;
		}
		ResolveColumn(a);
	}

	/// <summary>
	/// Declares the same two trigger-table names as triggers use, as table aliases that each copy
	/// the target's items.
	/// </summary>
	void BindInsertedDeletedScope(MultiListNode a,ContextInfo b)
	{
		if(a == null) return;
		ResolveSimpleName(a.Lead);
		BindTableAlias(a);
		ContextInfo inserted = Scope.Declare(StringResolver.GetString(-322667777),ContextType.TableAlias,null);
		ContextInfo deleted = Scope.Declare(StringResolver.GetString(-322667794),ContextType.TableAlias,null);
		if(b != null)
		{
			inserted.AddItems(b.Items);
			deleted.AddItems(b.Items);
		}
		foreach(AssignmentNode2 item in a.FirstItems)
		{
			BindAliasedColumn(item,ContextType.ColumnAlias);
		}
	}

	void BindCollateClause(SingleExpressionStatement a)
	{
		if(a.Expression!=null)
			BindNode(a.Expression);
	}

	/// <summary>
	/// Binds the condition, then both branches.
	/// </summary>
	void BindDeclareCursor(IfElseStatement a)
	{
		BindNode(a.Condition);
		BindStatementBody(a.ThenStatement);
		BindStatementBody(a.ElseStatement);
	}

	/// <summary>
	/// Tries a target reference first and falls back to a procedure reference when that yields
	/// null.
	/// </summary>
	ContextInfo FindOrDeclareContext(FullyQualifiedNameNode a,AstNode b)
	{
		ContextInfo c = ResolveTargetReference(a,b);
		if(c != null)
			return c;
		return ResolveProcedureReference(a,b);
	}
}
