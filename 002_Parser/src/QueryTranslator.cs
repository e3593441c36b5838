/*
 * Rewrites a table-returning function whose body inserts rows into one select, or returns the
 * input sql unchanged when a guard fails. ExtractRowSources works on an already parsed function.
 * It finds the values assigned to variables and parameters and builds text replacements that point
 * each variable use at the nearest group of values. TranslateSelectStatement reparses the script
 * and expands every insert into selects chained by UNION ALL, filters each by its enclosing
 * IfElseStatement tests, and emits the value groups as WITH entries. Both share
 * BuildRowSourceGroups, and shapes that cannot be handled throw TranspilationException or
 * TranspilationNotImplementedException.
 */
using System;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using static Parser.TSQL.Base.BaseTSqlTransformations;

/// <summary>
/// Stateless; the only shared data are the two read-only type sets below, used by
/// ConvertAppendAssignment.
/// </summary>
internal static class QueryTranslator
{
	/// <summary>
	/// Types for which an addition assignment has its whole value wrapped in a one-argument node
	/// named by a resolved string.
	/// </summary>
	private static readonly System.Collections.Frozen.FrozenSet<DataType> _numericTypes = new[] { DataType.TinyInt, DataType.SmallInt, DataType.Int, DataType.SmallMoney, DataType.Money, DataType.BigInt, DataType.Float, DataType.Decimal, DataType.Numeric }.ToFrozenSet();
	/// <summary>
	/// Types for which an addition assignment with a string-like right operand becomes a
	/// two-argument node over both operands.
	/// </summary>
	private static readonly System.Collections.Frozen.FrozenSet<DataType> _stringTypes = new[] { DataType.Char, DataType.NChar, DataType.Varchar, DataType.Text, DataType.NVarchar, DataType.NText, DataType.VarcharMax, DataType.NVarcharMax }.ToFrozenSet();

	/// <summary>
	/// Always returns exactly one statement, either the rewritten script or the original sql.
	/// rowSources is only read to refuse the rewrite when any bound reference is table-typed.
	/// </summary>
	public static IReadOnlyList<TranslatedStatement> TranslateSelectStatement(CreateFunctionStatement? function, string sql, LabeledRange[] rowSources)
	{
		// Name and object type are read before any guard, so every return path labels its result
		// the same way, including when function is null.
		var name = (function as IObjectDeclaration)?.DeclaredName.FullName2;
		var objectType = (function as IObjectDeclaration)?.ObjectType;

		// The function must return a table declared through a DataTypeSpecifier, have no
		// Declaration and have an ExecuteAs name, which is used below as the tracked name for
		// branch filtering.
		if (function?.ReturnType is not { } returnType
			|| returnType.GetDataType() != DataType.Table
			|| returnType is not DataTypeSpecifier tableType
			|| function.Declaration != null
			|| function.ExecuteAs == null
			|| rowSources.SelectMany(_ => _.GetItems()).Any(_ => _.GetDataType() is { } type && type.GetDataType() == DataType.Table))
		{
			return new SingleItemList<TranslatedStatement>(TranslatedStatement.Build(name, objectType, sql));
		}

		// The text is parsed again so the rewrite mutates a fresh tree rather than the caller's
		// function; the lexer is kept to read the text of nested selects later.
		var statements = Parser.TSQL.SqlServer.Api.ParseScript(sql, out var lexer)?.Statements;
		if (statements is not { Count: 1 } || statements[0] is not CreateFunctionStatement parsed)
			return new SingleItemList<TranslatedStatement>(TranslatedStatement.Build(name, objectType, sql));

		// Insert start offsets later decide which assignment of a variable each insert should see.
		var inserts = parsed.GetAllChildrenRecursivelyOfType<InsertStatement>();
		var groups = CollectRowSources(parsed, lexer, inserts.Select(_ => _.TextRange.Offset).ToHashSet());

		// Only column definitions are indexed, so index counts columns and skips other table
		// items; each spec keeps the column's default value, or an empty node for nullable
		// columns.
		var allColumns = tableType.Arguments
			.Where(_ => _ != null && _.GetItemType() == TableItemType.ColumnDefinition)
			.Select((column, index) => new ArgumentSpec(
				column.DefaultValue.Name,
				index,
				column.DefaultValue.Extra != null,
				column.DefaultValue.Collation,
				GetDefaultValue(column.DefaultValue)))
			.ToArray();
		// Columns whose spec reports IsDescending are left out of the per-insert selects;
		// BuildOuterSelect adds them back, and the count difference decides whether it lists
		// columns.
		var columns = allColumns.Where(_ => _ != null && !_.IsDescending()).ToArray();

		// One select per VALUES row, or the insert's own select when Top is set; an insert with
		// neither throws.
		var selects = inserts.SelectMany(_ => ExpandInsertStatement(_, columns)).ToArray();
		if (selects.Length == 0)
			return new SingleItemList<TranslatedStatement>(TranslatedStatement.Build(name, objectType, sql));

		// The first select heads the union chain; its Clause is saved here and restored once the
		// chain is built.
		var first = WrapJoinedSelect(selects[0]);
		ApplyConditionFilter(function.ExecuteAs.FullName2, first);
		AssignColumnTargets(first, columns);

		var query = first.SelectClause;
		var current = query;
		var clause = query.Clause;
		// Each further select is attached as a UNION ALL join of the previous link, and that
		// link's Clause is cleared. Example: inserts A, B, C give A UNION ALL B UNION ALL C, with
		// A's saved Clause restored after the loop.
		for (var index = 1; index < selects.Length; index++)
		{
			var next = WrapJoinedSelect(selects[index]);
			current.Clause = null;
			current.Body.Clauses.Add(JoinClause2.Create(next.SelectClause, QueryJoinType.UnionAll));
			current = next.SelectClause;
			ApplyConditionFilter(function.ExecuteAs.FullName2, next);
			AssignColumnTargets(next, columns);
		}
		query.Clause = clause;

		// listColumns is true only when some columns were excluded at the IsDescending filter, so
		// the outer select must list every column itself.
		var outer = BuildOuterSelect(query, allColumns, allColumns.Length != columns.Length);
		// Insert targets that are ListNode instances contribute their items to the outer WITH
		// list, after the variable groups.
		var targets = inserts.Select(_ => _.Target).OfType<ListNode>().ToArray();
		if (groups.Length != 0 || targets.Length != 0)
			AddWithClauses(outer, groups, targets);

		// The body becomes the outer select and the function is marked as a select function;
		// ExecuteAs and the function options are cleared because they belong to the
		// multi-statement form.
		parsed.Declaration = outer;
		parsed.SetFunctionType(FunctionType.Select);
		parsed.ExecuteAs = null;
		parsed.FunctionOptions = null;

		var script = new Parser.TSQL.SqlServer.StringOutput().Script(parsed);
		return new SingleItemList<TranslatedStatement>(TranslatedStatement.Build(name, objectType, script));
	}

	/// <summary>
	/// Returns the value groups, text replacements that make each variable use read from a group,
	/// and an Unsupported flag. Functions failing the table-return guard give empty results with
	/// the flag false.
	/// </summary>
	internal static (LabeledRange[] RowSources, (string Sql, TextRange Range)[] Assignments, bool Unsupported) ExtractRowSources(CreateFunctionStatement? function, AstNode[] nodes, BaseLexer lexer)
	{
		var assignments = new List<(string Sql, TextRange Range)>();
		var groups = Array.Empty<LabeledRange>();

		if (function?.ReturnType is { } returnType
			&& returnType.GetDataType() == DataType.Table
			&& function.Declaration == null
			&& function.ExecuteAs != null)
		{
			// Cursor declarations, UpdateStatement2, DeleteStatement and ConditionalStatement7
			// nodes make the whole function unsupported.
			if (nodes.Any(_ => _ is DeclareVariableStatement declare
				? declare.GetDeclareType() == DeclareType.Cursor
				: _ is UpdateStatement2 or DeleteStatement or ConditionalStatement7))
			{
				return (Array.Empty<LabeledRange>(), Array.Empty<(string, TextRange)>(), true);
			}

			// Parameters are bound as default references (last argument true) with an empty range;
			// declared variables record the range of their initial value.
			var parameters = function.Parameters
				.Select(_ => new BoundReference(_.Target, _.Source as DataTypeSpecifier, null, TextRange.Empty, true));
			var references = nodes.OfType<DeclaredTypeNode>()
				.Select(_ => new BoundReference(_.Identifier, _.DataType as DataTypeSpecifier, null, _.Value?.TextRange ?? TextRange.Empty, false))
				.ToArray()
				.Union(parameters)
				.ToArray();

			// Any table-typed variable or parameter makes the function unsupported, matching the
			// guard in TranslateSelectStatement.
			if (references.Any(_ => _.GetDataType() is { } type && type.GetDataType() == DataType.Table))
				return (Array.Empty<LabeledRange>(), Array.Empty<(string, TextRange)>(), true);

			// Nothing declared and no parameters: there is nothing to bind and nothing
			// unsupported.
			if (references.Length == 0)
				return (Array.Empty<LabeledRange>(), Array.Empty<(string, TextRange)>(), false);

			// DistinctBy keeps ToDictionary from throwing when a variable is declared more than
			// once.
			var referencesByName = references
				.DistinctBy(_ => _.GetReference().FullName2)
				.ToDictionary(_ => _.GetReference().FullName2);
			var insertOffsets = function.GetAllChildrenRecursivelyOfType<InsertStatement>()
				.Select(_ => _.TextRange.Offset)
				.ToHashSet();

			// Long names are used here (useShortNames false), unlike the pass in
			// TranslateSelectStatement.
			groups = BuildRowSourceGroups(function, references, lexer, insertOffsets, false);

			// Maps each variable name to every group holding it, with that group's label and
			// range; a variable split by SplitGroups appears in several groups.
			var rangesByName = groups
				.SelectMany(group => group.GetItems()
					.Select(_ => new Triple<Meta.FullyQualifiedName, string, TextRange>(_.GetReference().FullName2, group.GetLabel(), group.GetRange())))
				.GroupBy(_ => _.GetFirst())
				.ToDictionary(_ => _.Key, _ => _.Select(item => (Range: item.GetThird(), Label: item.GetSecond())).ToList());

			// Every use of a known variable anywhere in the function is pointed at the nearest
			// group that does not start after it.
			foreach (var variable in function.GetAllChildrenRecursivelyOfType<SimpleName>().Where(_ => referencesByName.ContainsKey(_.FullName2)))
			{
				if (!rangesByName.TryGetValue(variable.FullName2, out var ranges))
					continue;

				// Smallest distance wins. Example: a use at offset 500 with groups ending at 300
				// and 450 picks the group ending at 450 (distance 50); a group overlapping the use
				// scores 0.
				var closest = ranges
					.Select(_ => (Label: _.Label, Distance: GetDistanceBefore(variable.TextRange, _.Range)))
					.Where(_ => _.Distance.HasValue)
					.OrderBy(_ => _.Distance!.Value)
					.FirstOrDefault();

				// With no qualifying group, FirstOrDefault yields a tuple with a null label and no
				// distance, so nothing is added.
				if (closest.Label != null || closest.Distance.HasValue)
					assignments.AddRange(BuildVariableAssignments(variable, closest.Label!));
			}
		}

		return (groups, assignments.ToArray(), false);
	}

	/// <summary>
	/// Gap from the end of candidate back to the start of range: null when candidate starts after
	/// range ends, 0 when they overlap. Example: range 100..120 and candidate 40..60 give 40;
	/// candidate 110..130 gives 0.
	/// </summary>
	private static int? GetDistanceBefore(TextRange range, TextRange candidate)
	{
		if (candidate.Offset > range.EndOffset)
			return null;
		if (candidate.EndOffset > range.Offset)
			return 0;
		return range.Offset - candidate.EndOffset;
	}

	/// <summary>
	/// Leaves every reference with exactly one value. References with zero or one value stay in
	/// their group. A reference with several values keeps only the last value before each insert.
	/// If more than one remains, each becomes its own one-item group labeled with the group label,
	/// a resolved string and a 1-based index.
	/// </summary>
	private static LabeledRange[] SplitGroups(LabeledRange[] groups, HashSet<int> insertOffsets)
	{
		var result = new List<LabeledRange>();

		foreach (var group in groups)
		{
			var kept = new List<BoundReference>();

			foreach (var reference in group.GetItems())
			{
				var arguments = reference.GetArguments();
				if (arguments == null || arguments.Length <= 0)
				{
					kept.Add(reference);
				}
				else if (reference.GetArguments().Length == 1)
				{
					var argument = reference.GetArguments()[0];
					var copy = reference.Clone();
					copy.SetArguments(new[] { argument });
					copy.SetRange(argument.TextRange);
					kept.Add(copy);
				}
				else
				{
					// Latest first, so that SelectLastBeforeOffsets finds the last value preceding
					// each insert with FirstOrDefault.
					var ordered = reference.GetArguments().OrderByDescending(_ => _.TextRange.Offset).ToArray();
					// Mutates the clause lists in place before selection; see MergeClauseLists.
					MergeClauseLists(ordered);
					var selected = SelectLastBeforeOffsets(ordered, insertOffsets);

					if (selected.Length == 1)
					{
						var argument = selected[0];
						var copy = reference.Clone();
						copy.SetArguments(new[] { argument });
						copy.SetRange(argument.TextRange);
						kept.Add(copy);
					}
					else
					{
						foreach (var (argument, index) in selected.Select((argument, index) => (argument, index)))
						{
							var copy = reference.Clone();
							copy.SetArguments(new[] { argument });
							result.Add(new LabeledRange(
								$"{group.GetLabel()}{StringResolver.GetString(-322509621)}{index + 1}",
								argument.TextRange,
								new[] { copy }));
						}
					}
				}
			}

			// The rebuilt group spans from the first value of its earliest reference to the end of
			// the first value of its latest reference.
			if (kept.Count > 0)
			{
				var ordered = kept.OrderBy(_ => _.GetRange().Offset).ToArray();
				var start = ordered.First().GetArguments().First().TextRange;
				var end = ordered.Last().GetArguments().First().TextRange;
				var copy = group.Clone();
				copy.SetItems(kept.ToArray());
				copy.SetRange(new TextRange(start.Offset, end.EndOffset));
				result.Add(copy);
			}
		}

		return result.ToArray();
	}

	/// <summary>
	/// Works in place on an array ordered latest first. Each ClauseListNode4 absorbs the entries
	/// after it back to the nearest one that is no clause list. Other clause lists hand over their
	/// paired Items and OtherItems, and that nearest other expression, the latest before it in
	/// text, becomes LeadItem.
	/// </summary>
	private static void MergeClauseLists(SqlExpression[] expressions)
	{
		for (var i = 0; i < expressions.Length; i++)
		{
			if (expressions[i] is not ClauseListNode4 target)
				continue;

			for (var j = i + 1; j < expressions.Length; j++)
			{
				var expression = expressions[j];
				if (expression is ClauseListNode4 other)
				{
					for (var k = 0; k < other.Items.Count; k++)
					{
						// Parents are cleared first so the nodes can be attached to the target
						// list.
						other.Items[k].ParentNode = null;
						other.OtherItems[k].ParentNode = null;
						target.Items.Add(other.Items[k]);
						target.OtherItems.Add(other.OtherItems[k]);
					}
				}
				else
				{
					target.LeadItem = expression;
					break;
				}
			}
		}
	}

	/// <summary>
	/// For each insert offset, from the latest down, takes the first expression in the latest-first
	/// array that starts before it, with no repeats. Example: values at 10 and 50 and inserts at 30
	/// and 80 select the value at 50, then the one at 10.
	/// </summary>
	private static SqlExpression[] SelectLastBeforeOffsets(SqlExpression[] expressions, HashSet<int> insertOffsets)
	{
		var selected = new List<SqlExpression>();
		var offsets = insertOffsets.OrderByDescending(_ => _).ToArray();

		foreach (var offset in offsets)
		{
			var expression = expressions.FirstOrDefault(_ => _.TextRange.Offset < offset);
			if (expression != null && !selected.Contains(expression))
				selected.Add(expression);
		}

		return selected.ToArray();
	}

	/// <summary>
	/// Groups references through the shared dependency helper and labels each group with a resolved
	/// prefix and a 1-based index. The range runs from the earliest value start to the end of the
	/// value that starts last, or is empty when no reference has values.
	/// </summary>
	private static LabeledRange[] GroupByDependencies(IEnumerable<BoundReference> references, Func<BoundReference, IEnumerable<BoundReference>> dependencies)
	{
		return Util.DependencyExtensions.GroupByDependencies(references, dependencies, true, null)
			.Select((group, index) =>
			{
				var arguments = group
					.SelectMany(_ => _.GetArguments() ?? Array.Empty<SqlExpression>())
					.OrderBy(_ => _.TextRange.Offset)
					.ToArray();
				var range = arguments.Length == 0
					? TextRange.Empty
					: new TextRange(arguments.First().TextRange.Offset, arguments.Last().TextRange.EndOffset);
				return new LabeledRange($"{StringResolver.GetString(-322618352)}{index + 1}", range, group.ToArray());
			})
			.ToArray();
	}

	/// <summary>
	/// Returns the other bound references named inside this reference's values. Names whose parent
	/// is schema-qualified are ignored. With useShortNames only names ending in '_' count; each is
	/// looked up after trimming trailing underscores and adding a resolved prefix. Self references
	/// and unknown names are dropped.
	/// </summary>
	private static IEnumerable<BoundReference> GetDependencies(BoundReference reference, IReadOnlyDictionary<Meta.FullyQualifiedName, BoundReference> referencesByName, bool useShortNames)
	{
		var arguments = reference.GetArguments();
		if (arguments == null || arguments.Length <= 0)
			return Array.Empty<BoundReference>();

		var names = new List<SimpleName>();
		foreach (var argument in reference.GetArguments())
		{
			names.AddRange(argument.GetAllChildrenRecursivelyWhere(node =>
					node is SimpleName name
					&& (node.ParentNode is not FullyQualifiedNameNode qualified || !qualified.HasSchema())
					&& (!useShortNames || name.Name.EndsWith('_')))
				.OfType<SimpleName>());
		}

		return names
			.Select(_ => useShortNames
				? _.FullName2.WithName(StringResolver.GetString(-322441981) + _.Name.TrimEnd('_'))
				: _.FullName2)
			.Where(_ => !_.Equals(reference.GetReference().FullName2) && referencesByName.ContainsKey(_))
			.Distinct()
			.Select(_ => referencesByName[_]);
	}

	/// <summary>
	/// Builds one replacement: a select of the variable's result column from the group named
	/// source, printed as text and paired with the use's range. Uses that are SET, declaration,
	/// OptionFlagsNode or variable-assignment targets yield nothing.
	/// </summary>
	internal static (string Sql, TextRange Range)[] BuildVariableAssignments(SimpleName variable, string source)
	{
		var parent = variable.ParentNode;
		if (parent is SetStatement or DeclaredTypeNode or OptionFlagsNode
			|| parent is AssignmentNode2 assignment && assignment.GetColumnKind() == ColumnExpressionType.VarOperation)
		{
			return Array.Empty<(string, TextRange)>();
		}

		var select = DelegatingExpression.Wrap(QueryExpressionNode.Create(
			NodeListNode.CreateFrom(new[] { AssignmentNode2.CreateAssignment(ToResultColumnName(variable)) }),
			TableSourceList.FromTableName(FullyQualifiedNameNode.CreateFromObject(source))));

		var output = new Parser.TSQL.SqlServer.StringOutput();
		output.PrintNode(select);
		var sql = output.ToString();

		return new[] { (sql, variable.TextRange) };
	}

	/// <summary>
	/// The result column is the name without leading '@' plus a resolved suffix. Reserved words are
	/// checked on the name before the suffix is added and produce a bracketed identifier.
	/// </summary>
	private static SimpleName ToResultColumnName(SimpleName variable)
	{
		var name = variable.Name.TrimStart('@');
		if (BaseTSqlSemanticEngine.ReservedWords.Contains(name))
			return new BracketedIdentifier2(name + StringResolver.GetString(-322509621), TextRange.Empty);

		return SimpleName.Create(variable.Name.TrimStart('@') + StringResolver.GetString(-322509621));
	}

	/// <summary>
	/// A select that already has union joins is nested as a derived table under a select of a
	/// resolved single name, with a resolved alias, so it acts as one union member. Copying the
	/// parent keeps branch lookup through IfElseStatement ancestors working.
	/// </summary>
	private static SelectStatement WrapJoinedSelect(SelectStatement select)
	{
		var joins = select.SelectClause.Body.Clauses;
		if (joins == null || joins.Count <= 0)
			return select;

		var wrapped = SelectStatement.Create(
			NodeListNode.CreateFrom(new[] { AssignmentNode2.CreateAssignment(FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322505900))) }),
			select.SelectClause,
			SimpleName.Create(StringResolver.GetString(-322617454)));
		wrapped.ParentNode = select.ParentNode;
		return wrapped;
	}

	/// <summary>
	/// Each group becomes a WITH entry named by its label, whose query selects every reference's
	/// value under its result column name; Single relies on SplitGroups leaving one value per
	/// reference. Insert target items follow the groups.
	/// </summary>
	private static void AddWithClauses(SelectStatement select, LabeledRange[] groups, ListNode[] targets)
	{
		var entries = new List<KeyValueNode>();

		if (groups.Length != 0)
		{
			foreach (var group in groups)
			{
				var query = QueryExpressionNode.Create(NodeListNode.CreateFrom(group.GetItems()
					.Select(_ => AssignmentNode2.CreateAssignment(_.GetArguments().Single(), ToResultColumnName(_.GetReference())))
					.ToArray()));
				entries.Add(KeyValueNode.Create(SimpleName.Create(group.GetLabel()), query));
			}
		}

		entries.AddRange(targets.SelectMany(_ => _.Items));
		select.WithClause = ListNode.Create(entries.ToArray());
	}

	/// <summary>
	/// A select without a body specification is left without a filter.
	/// </summary>
	private static void ApplyConditionFilter(Meta.FullyQualifiedName executeAsName, SelectStatement select)
	{
		var specification = select.SelectClause?.Body?.Query;
		if (specification == null)
			return;

		AddHavingCondition(specification, select, executeAsName);
	}

	/// <summary>
	/// ANDs the tests of every enclosing IfElseStatement. A test is used as is when node is in its
	/// then-branch, wrapped by WrapperNode10 when node is in its else-branch, and skipped
	/// otherwise. When tracked names are given, every test is checked first and throws if it
	/// mentions them.
	/// </summary>
	private static SqlExpression? BuildBranchCondition(AstNode node, Meta.FullyQualifiedName? variableName, Meta.FullyQualifiedName? executeAsName)
	{
		var branches = node.FindAllParentsOfType<IfElseStatement>().ToArray();
		if (branches.Length == 0)
			return null;

		SqlExpression? condition = null;
		foreach (var branch in branches)
		{
			var test = branch.Condition;
			if (variableName != null || executeAsName != null)
				EnsureNoTrackedReferences(executeAsName, variableName, test);

			var inThen = IsDescendantOf(node, branch.ThenStatement);
			var elseStatement = branch.ElseStatement;
			var inElse = elseStatement != null && IsDescendantOf(node, elseStatement);

			SqlExpression term;
			if (inThen)
				term = test;
			else if (inElse)
				term = WrapperNode10.Wrap(test);
			else
				continue;

			condition = condition == null ? term : BinaryExpression2.CreateAnd(condition, term);
		}

		return condition;
	}

	/// <summary>
	/// With an enclosing branch, the value is paired with its condition in a ClauseListNode4 that
	/// keeps the value's range; without one, the value is only checked for the tracked names.
	/// </summary>
	private static SqlExpression CombineWithBranchCondition(Meta.FullyQualifiedName executeAsName, Meta.FullyQualifiedName variableName, SqlExpression expression)
	{
		var condition = BuildBranchCondition(expression, variableName, executeAsName);
		if (condition == null)
		{
			EnsureNoTrackedReferences(executeAsName, variableName, expression);
			return expression;
		}

		var combined = new ClauseListNode4(expression.TextRange);
		expression.ParentNode = null;
		condition.ParentNode = null;
		combined.Items.Add(condition);
		combined.OtherItems.Add(expression);
		return combined;
	}

	/// <summary>
	/// Walks up by reference identity starting at the parent, so a node is never its own
	/// descendant.
	/// </summary>
	private static bool IsDescendantOf(AstNode node, AstNode ancestor)
	{
		for (var current = node?.ParentNode; current != null; current = current.ParentNode)
		{
			if (ReferenceEquals(current, ancestor))
				return true;
		}

		return false;
	}

	/// <summary>
	/// Names unnamed select items after the returned table's columns by position. A select of just
	/// the resolved single name is skipped; otherwise the item count must equal the column count or
	/// it throws.
	/// </summary>
	private static void AssignColumnTargets(SelectStatement select, ArgumentSpec[] columns)
	{
		var items = select.SelectClause.Body.Query.SelectClause.Nodes;
		if (items != null && items.Count == 1
			&& items[0]?.Value is FullyQualifiedNameNode star
			&& star.GetObjectName4() == StringResolver.GetString(-322505900))
		{
			return;
		}

		if (columns.Length != items.Count)
			throw new TranspilationException(StringResolver.GetString(-322618363));

		for (var i = 0; i < items.Count; i++)
		{
			if (items[i].Target == null)
				items[i].Target = columns[i].Source;
		}
	}

	/// <summary>
	/// Without listColumns, selects the resolved single name from the union under a resolved alias.
	/// Otherwise columns are listed in table order. IsDescending columns become an empty select
	/// named after the column, columns with a left operand select that expression (detached first),
	/// and the rest select by name.
	/// </summary>
	private static SelectStatement BuildOuterSelect(QueryExpressionNode query, ArgumentSpec[] columns, bool listColumns)
	{
		if (!listColumns)
		{
			return SelectStatement.Create(
				NodeListNode.CreateFrom(new[] { AssignmentNode2.CreateAssignment(FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322505900))) }),
				query,
				SimpleName.Create(StringResolver.GetString(-322617410)));
		}

		var items = new List<AssignmentNode2>();
		foreach (var column in columns)
		{
			if (column.IsDescending())
			{
				items.Add(AssignmentNode2.CreateAssignment(CreateEmptySelect(), SimpleName.Create(column.Source.Name)));
			}
			else if (column.GetLeftOperand() != null)
			{
				column.GetLeftOperand().ParentNode = null;
				items.Add(AssignmentNode2.CreateAssignment(column.GetLeftOperand()));
			}
			else
			{
				items.Add(AssignmentNode2.CreateAssignment(SimpleName.Create(column.Source.Name)));
			}
		}

		return SelectStatement.Create(NodeListNode.CreateFrom(items.ToArray()), query, SimpleName.Create(StringResolver.GetString(-322617410)));
	}

	/// <summary>
	/// Columns with a right or left operand count as computed and are filled in where the insert's
	/// column list omits them. When Top is set, that select is reused with the insert's target as
	/// its WITH list; otherwise each VALUES row becomes a select, and no rows throws.
	/// </summary>
	private static SelectStatement[] ExpandInsertStatement(InsertStatement insert, ArgumentSpec[] columns)
	{
		var computedColumns = columns
			.Where(_ => _ != null && (_.GetRightOperand() != null || _.GetLeftOperand() != null))
			.ToArray();

		var top = insert.Top;
		if (top != null)
		{
			top.WithClause = insert.Target;
			var queries = new List<QueryExpressionNode> { top.SelectClause };
			// Every union member of the reused select is rewired, not only the first.
			queries.AddRange(top.SelectClause.Body.Clauses.Select(_ => _.Source));
			RewireColumns(queries.ToArray());
			return new[] { top };
		}

		var values = insert.Values;
		if (values == null || values.Count <= 0)
			throw new TranspilationException(StringResolver.GetString(-322617423));

		var selects = values.Select(_ => SelectStatement.Create(BuildInsertColumns(_.Entries))).ToArray();
		// The insert becomes each generated select's parent so branch conditions are found from it.
		foreach (var select in selects)
			select.ParentNode = insert;
		return selects;

		// Unnamed items are named by the insert's column at the same position, else by the table
		// column at that position. Computed columns are added only when the insert lists columns
		// and the column is not among them. They go in at their ordinal, clamped to the last
		// index, or are appended when the ordinal is past the end.
		void RewireColumns(QueryExpressionNode[] queries)
		{
			if (computedColumns == null || computedColumns.Length <= 0)
				return;

			foreach (var query in queries)
			{
				var specification = query.Body.Query;
				var items = new List<AssignmentNode2>();
				items.AddRange(specification.SelectClause.Nodes);

				for (var i = 0; i < items.Count; i++)
				{
					var item = items[i];
					if (item?.Value is FullyQualifiedNameNode star && star.GetObjectName4() == StringResolver.GetString(-322505900))
						continue;

					if (items[i].Target != null)
						continue;

					if (insert.Columns.Count > 0)
					{
						var column = insert.Columns.ElementAtOrDefault(i);
						if (column != null)
						{
							items[i].Target = column.ObjectIdentifier;
							continue;
						}
					}

					var spec = columns.ElementAtOrDefault(i);
					if (spec != null)
						items[i].Target = spec.Source;
				}

				var insertColumns = insert.Columns;
				if (insertColumns != null && insertColumns.Count > 0)
				{
					foreach (var computed in computedColumns)
					{
						var value = computed.GetRightOperand() ?? computed.GetLeftOperand();
						var match = insert.Columns
							.Select((column, index) => new TypedPair<FullyQualifiedNameNode, int>(column, index))
							.FirstOrDefault(_ => Util.Extensions.StringExtensions.EqualsSimple(_.GetFirst().GetObjectName4(), computed.Source.Name));
						// Example: with 3 items, a computed column of ordinal 1 missing from the
						// list is inserted at index 1; with ordinal 5 it is appended.
						var position = Math.Min(match?.GetSecond() ?? computed.GetOrdinal(), specification.SelectClause.Nodes.Count - 1);

						if (match == null)
						{
							if (computed.GetOrdinal() <= specification.SelectClause.Nodes.Count - 1)
								items.Insert(position, AssignmentNode2.CreateAssignment(value, SimpleName.Create(computed.Source.Name)));
							else
								items.Add(AssignmentNode2.CreateAssignment(value, SimpleName.Create(computed.Source.Name)));
						}
					}
				}

				specification.SelectClause = NodeListNode.CreateFrom(items.ToArray());
			}
		}

		// Values plus computed columns must cover every column or it throws. Computed columns
		// missing from the insert's list are placed as in RewireColumns. A listed computed column
		// whose supplied value is a SimpleNode has that item replaced by the computed expression
		// under the column's name.
		NodeListNode BuildInsertColumns(OwnedList<SqlExpression> entries)
		{
			if (entries.Count + computedColumns.Length < columns.Length)
				throw new TranspilationException(StringResolver.GetString(-322618363));

			var items = new List<AssignmentNode2>();
			var rowItems = entries.Select((value, index) => MapColumn(value, index)).ToArray();
			items.AddRange(rowItems);

			if (computedColumns != null && computedColumns.Length > 0)
			{
				var insertColumns = insert.Columns;
				if (insertColumns != null && insertColumns.Count > 0)
				{
					foreach (var computed in computedColumns)
					{
						var value = computed.GetRightOperand() ?? computed.GetLeftOperand();
						var match = insert.Columns
							.Select((column, index) => new TypedPair<FullyQualifiedNameNode, int>(column, index))
							.FirstOrDefault(_ => Util.Extensions.StringExtensions.EqualsSimple(_.GetFirst().GetObjectName4(), computed.Source.Name));
						var position = Math.Min(match?.GetSecond() ?? computed.GetOrdinal(), entries.Count - 1);

						if (match == null)
						{
							if (computed.GetOrdinal() <= entries.Count - 1)
								items.Insert(position, AssignmentNode2.CreateAssignment(value, SimpleName.Create(computed.Source.Name)));
							else
								items.Add(AssignmentNode2.CreateAssignment(value, SimpleName.Create(computed.Source.Name)));
						}
						else if (entries.ElementAt(match.GetSecond()) is SimpleNode)
						{
							items[items.IndexOf(rowItems[position])] = AssignmentNode2.CreateAssignment(value, SimpleName.Create(match.GetFirst().GetObjectName4()));
						}
					}
				}
			}

			return NodeListNode.CreateFrom(items.ToArray());
		}

		// Values past the end of the insert's column list get no name here; AssignColumnTargets
		// names them later.
		AssignmentNode2 MapColumn(SqlExpression value, int index)
		{
			var column = insert.Columns.ElementAtOrDefault(index);
			return AssignmentNode2.CreateAssignment(value, column != null ? SimpleName.Create(column.GetObjectName4()) : null);
		}
	}

	/// <summary>
	/// Replaces each reference with a clone carrying its assigned values: declaration initializers,
	/// SET statements and variable-assignment select columns, each combined with its branch
	/// condition. Unassigned references get no values when default, or one empty node otherwise, so
	/// only parameters drop out at the later non-empty filter.
	/// </summary>
	private static void BindVariableValues(CreateFunctionStatement function, BoundReference[] references, BaseLexer lexer)
	{
		// ToDictionary throws on repeated names; BuildRowSourceGroups merges references by name
		// before calling this.
		var typesByName = references.ToDictionary(_ => _.GetReference().FullName2, _ => _.GetDataType()?.GetDataType());

		var valuesByName = function
			.GetAllChildrenRecursivelyWhere(node => node is DeclaredTypeNode declared
				? declared.Value != null
				: node is SetStatement
					|| node is AssignmentNode2 assignment
						&& assignment.GetColumnKind() == ColumnExpressionType.VarOperation
						&& assignment.Name != null
						&& assignment.Value != null)
			.Select(ExtractBinding)
			.Where(_ => _.Value != null)
			.GroupBy(_ => _.Name)
			.ToDictionary(_ => _.Key!, BuildBindings);

		for (var i = 0; i < references.Length; i++)
		{
			var reference = references[i];
			if (valuesByName.TryGetValue(reference.GetReference().FullName2, out var bindings))
			{
				var values = bindings.Select(_ => _.GetFirst()).ToArray();
				if (values != null && values.Length > 0)
				{
					var copy = reference.Clone();
					copy.SetArguments(values.ToArray());
					references[i] = copy;
				}
			}
			else
			{
				var copy = reference.Clone();
				copy.SetArguments(references[i].GetIsDefault()
					? Array.Empty<SqlExpression>()
					: new SqlExpression[] { EmptyTypedNode.CreateEmptyNode() });
				references[i] = copy;
			}
		}

		(Meta.FullyQualifiedName? Name, SqlExpression? Value) ExtractBinding(AstNode node)
		{
			// SetStatement supplies its LanguageLiteral name and AnsiNullsOption value as the node
			// names them; select assignments are rebuilt into a standalone select.
			switch (node)
			{
				case DeclaredTypeNode declared:
					return (declared.Identifier.FullName2, declared.Value);
				case SetStatement set:
					return (set.LanguageLiteral.FullName2, set.AnsiNullsOption);
				case AssignmentNode2 assignment:
					return (assignment.Name.FullName2, RewriteAssignmentAsSelect(assignment, lexer, typesByName));
				default:
					return (null, null);
			}
		}

		// Each value keeps the text range it had before any branch wrapping, so later distance and
		// range logic uses its source position.
		ValuePair<SqlExpression, TextRange>[] BuildBindings(IGrouping<Meta.FullyQualifiedName?, (Meta.FullyQualifiedName? Name, SqlExpression? Value)> group)
		{
			return group
				.Select(binding => new ValuePair<SqlExpression, TextRange>(
					CombineWithBranchCondition(function.ExecuteAs.FullName2, group.Key!, binding.Value!),
					binding.Value!.TextRange))
				.ToArray();
		}
	}

	/// <summary>
	/// Throws TranspilationNotImplementedException when expression mentions either name outside a
	/// schema-qualified name; with no expression or neither name it returns.
	/// </summary>
	private static void EnsureNoTrackedReferences(Meta.FullyQualifiedName? targetName, Meta.FullyQualifiedName? otherName, SqlExpression? expression)
	{
		if (expression == null || otherName is null && targetName is null)
			return;

		if (expression.GetAllChildrenRecursivelyWhere(node =>
				node is SimpleName name
				&& (node.ParentNode is not FullyQualifiedNameNode qualified || !qualified.HasSchema())
				&& (targetName != null && name.FullName2.Equals(targetName) || otherName != null && name.FullName2.Equals(otherName)))
			.Any())
		{
			throw new TranspilationNotImplementedException(StringResolver.GetString(-322617360), null);
		}
	}

	/// <summary>
	/// Declared variables are collected from the whole body, not only top-level nodes, and grouped
	/// with short names.
	/// </summary>
	private static LabeledRange[] CollectRowSources(CreateFunctionStatement function, BaseLexer lexer, HashSet<int> insertOffsets)
	{
		var variables = function.GetAllChildrenRecursivelyOfType<DeclaredTypeNode>()
			.Select(_ => new BoundReference(_.Identifier, _.DataType as DataTypeSpecifier, null, _.Value?.TextRange ?? TextRange.Empty, false))
			.ToArray();
		var parameters = function.Parameters
			.Select(_ => new BoundReference(_.Target, _.Source as DataTypeSpecifier, null, TextRange.Empty, true))
			.ToArray();
		var references = variables.Union(parameters).ToArray();

		if (references == null || references.Length <= 0)
			return Array.Empty<LabeledRange>();

		return BuildRowSourceGroups(function, references, lexer, insertOffsets, true);
	}

	/// <summary>
	/// Merges references of one name so all their values sit on one clone, binds assigned values,
	/// drops references still without values, then groups by dependency and splits by insert
	/// position.
	/// </summary>
	private static LabeledRange[] BuildRowSourceGroups(CreateFunctionStatement function, BoundReference[] references, BaseLexer lexer, HashSet<int> insertOffsets, bool useShortNames)
	{
		var merged = references
			.GroupBy(_ => _.GetReference().FullName2)
			.Select(group =>
			{
				var arguments = group.SelectMany(_ => _.GetArguments() ?? Array.Empty<SqlExpression>()).ToArray();
				var first = group.First().Clone();
				first.SetArguments(arguments);
				return first;
			})
			.ToArray();

		BindVariableValues(function, merged, lexer);

		var bound = merged.Where(_ => _.GetArguments().Length != 0).ToArray();
		var boundByName = bound.ToDictionary(_ => _.GetReference().FullName2);

		return SplitGroups(GroupByDependencies(bound, _ => GetDependencies(_, boundByName, useShortNames)), insertOffsets);
	}

	/// <summary>
	/// The enclosing SelectStatement must be exactly five parents up, or it throws. Its text is
	/// reparsed so the original tree is untouched, its select list is replaced by the value, and
	/// the wrapper takes the original offsets and parent so range and branch lookups still work.
	/// </summary>
	private static SqlExpression RewriteAssignmentAsSelect(AssignmentNode2 assignment, BaseLexer lexer, IReadOnlyDictionary<Meta.FullyQualifiedName, DataType?> typesByName)
	{
		if (assignment.ParentNode?.ParentNode?.ParentNode?.ParentNode?.ParentNode is not SelectStatement select)
			throw new TranspilationException(StringResolver.GetString(-322617478));

		var statements = Parser.TSQL.SqlServer.Api.ParseScript(lexer.GetText(select.TextRange), out _)?.Statements;
		if (statements is not { Count: 1 } || statements[0] is not SelectStatement parsed)
			throw new TranspilationException(StringResolver.GetString(-322617723));

		var value = ConvertAppendAssignment(assignment, typesByName);
		parsed.SelectClause.Body.Query.SelectClause = NodeListNode.CreateFrom(new[] { AssignmentNode2.CreateAssignment(value) });

		var wrapped = DelegatingExpression.Wrap(parsed.SelectClause);
		wrapped.StartOffset = select.StartOffset;
		wrapped.EndOffset = select.EndOffset;
		wrapped.ParentNode = select.ParentNode;
		return wrapped;
	}

	/// <summary>
	/// Only += on a variable of known type changes. For string types with a quoted string, or a
	/// schema-less QueryOptionsNode of a resolved name, on the right, it becomes a two-argument
	/// node of another resolved name. Numeric types wrap the whole value in a one-argument node;
	/// anything else is returned unchanged.
	/// </summary>
	private static SqlExpression ConvertAppendAssignment(AssignmentNode2 assignment, IReadOnlyDictionary<Meta.FullyQualifiedName, DataType?> typesByName)
	{
		if (assignment.GetOperatorKind() != AssignmentOperatorType.AdditionAssignment)
			return assignment.Value;

		if (!typesByName.TryGetValue(assignment.Name.FullName2, out var type) || !type.HasValue)
			return assignment.Value;

		var dataType = type.GetValueOrDefault();
		assignment.Value.ParentNode = null;

		if (_stringTypes.Contains(dataType) && assignment.Value is BinaryExpression2 binary)
		{
			var isString = binary.Right is QuotedStringLiteral
				|| binary.Right is QueryOptionsNode options
					&& options.Name is { } optionName
					&& !optionName.HasSchema()
					&& Util.Extensions.StringExtensions.EqualsSimple(options.Name.GetObjectName4(), StringResolver.GetString(-322534055));

			if (isString)
			{
				binary.Right.ParentNode = null;
				return QueryOptionsNode.Create(
					FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322561672)),
					new SqlExpression[] { binary.Left, binary.Right });
			}
		}

		if (!_numericTypes.Contains(dataType))
			return assignment.Value;

		return QueryOptionsNode.Create(
			FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322441939)),
			new SqlExpression[] { assignment.Value });
	}

	/// <summary>
	/// With no enclosing branch nothing changes; otherwise the condition is ANDed onto the existing
	/// HAVING expression, which is wrapped first, or becomes a new HAVING clause.
	/// </summary>
	private static void AddHavingCondition(QuerySpecification specification, AstNode node, Meta.FullyQualifiedName executeAsName)
	{
		var condition = BuildBranchCondition(node, null, executeAsName);
		if (condition == null)
			return;

		var having = specification.HavingClause;
		if (having != null)
		{
			var expression = having.Expression;
			if (expression != null)
			{
				specification.HavingClause.Expression = BinaryExpression2.CreateAnd(DelegatingExpression.Wrap(expression), condition);
				return;
			}
		}

		specification.HavingClause = WhereClause2.CreateExpressionWhere(condition);
	}

	/// <summary>
	/// Column default: its DEFAULT constraint value, else an empty node when the column is not
	/// declared NOT NULL, else null.
	/// </summary>
	private static SqlExpression? GetDefaultValue(ColumnDefinitionNode2 column)
	{
		var value = column.Options
			.FirstOrDefault(_ => _.GetConstraintType() == ColumnConstraintType.Default)
			?.Reference?.Option;
		if (value != null)
			return value;

		if (column.GetNullability() != NullabilityType.NotNull)
			return EmptyTypedNode.CreateEmptyNode();

		return null;
	}
}
