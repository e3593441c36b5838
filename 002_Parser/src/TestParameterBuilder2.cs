/*
 * Turns each declared parameter of a parsed procedure or function into a TestParameter.
 * BuildTestRunContext resolves user-defined types through scriptProvider and a fresh SQL Server
 * parse, and maps the data type. It then calls FillReference and FillAllowedValues, which each
 * search the whole definition tree again. Range expressions are tried before plain binary
 * comparisons when looking for the table column a parameter meets.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using Util.Extensions;
using DataType = Parser.TSQL.Base.DataType;
using Statement = Parser.TSQL.Base.Ast.Statement;

internal static class TestParameterBuilder2
{
	/// <summary>
	/// Returns null for a null definition, for any statement that is neither a procedure nor a
	/// function, and when no parameters are declared, rather than returning an empty context.
	/// </summary>
	internal static TestRunContext? BuildTestRunContext(Statement? definition, Func<FullyQualifiedName, string> scriptProvider)
	{
		if (definition is null)
		{
			return null;
		}
		DataTypeReference type;
		var parameters = GetParameters(definition);
		if (parameters is null || parameters.Count == 0)
		{
			return null;
		}
		DataTypeSpecifier variable;
		TestParameter item;
		var results = new List<TestParameter>();
		FullyQualifiedNameNode variableType;
		ContextInfo typeContext;
		string typeDef;
		IReadOnlyList<AstNode> statements;
		CreateTypeNode typeNode;
		FullyQualifiedName fqn;
		foreach (var parameter in parameters)
		{
			type = parameter.Source;
			variable = type as DataTypeSpecifier;
			if (variable is not null)
			{
				variableType = variable.TypeName;
				if (variableType is not null)
				{
					typeContext = variableType.Info;
					if (typeContext is not null && typeContext.Type == ContextType.Type)
					{
						// Without scriptProvider, a parameter of a user-defined type is skipped
						// entirely, so it is missing from Parameters instead of being added
						// without a type.
						if (scriptProvider is null)
						{
							continue;
						}
						fqn = GetTypeName(variable.TypeName);
						typeDef = scriptProvider(fqn);
						if (typeDef is not null)
						{
							// Parse errors are discarded; unless the first statement is a type
							// definition, the declared type node stays in use.
							statements = Parser.TSQL.SqlServer.Api.ParseScript(typeDef, out _).Statements;
							typeNode = (statements.Count > 0 ? statements[0] : null) as CreateTypeNode;
							if (typeNode is not null)
							{
								type = typeNode.Parameters;
							}
						}
					}
				}
			}
			// Precision and scale are the type node's first and second children read as integers,
			// e.g. children 10 and 2 give Precision 10 and Scale 2; a missing child gives null.
			item = new TestParameter()
			{
				Name = parameter.Target.Name,
				Type = ToColumnType(type.GetDataType()),
				Precision = type.FirstChild?.AsInt32(),
				Scale = type.SecondChild?.AsInt32(),
			};
			FillReference(definition, parameter, item);
			FillAllowedValues(definition, parameter, item);
			results.Add(item);
		}
		return new TestRunContext()
		{
			Parameters = results.ToArray(),
			ReturnsCursor = false,
		};
	}

	/// <summary>
	/// Leaves result untouched when no reference is found, when its name is null, or when the name
	/// has no resolved parent context.
	/// </summary>
	private static void FillReference(Statement definition, OptionFlagsNode declaration, TestParameter result)
	{
		ReferenceData? reference = FindReference(definition, declaration);
		INameNode? nameNode;
		if (reference is null || (nameNode = reference.Name) is null)
		{
			return;
		}
		ContextInfo? context = nameNode.Info?.EndReference?.Parent;
		if (context is null)
		{
			return;
		}
		// Set before the switch, so any other context kind still records the operator and bounds
		// without names; Start and End stay null unless a range matched as Between.
		result.OperatorType = reference.Type;
		result.StartColumn = reference.Start;
		result.EndColumn = reference.End;
		switch (context.Type)
		{
			case ContextType.Table:
				// The column text prefers the resolved end name, then the object part when a
				// schema is given, then the whole name.
				result.RefColumnName = (nameNode as FullyQualifiedNameNode) is { } qualifiedName
					? qualifiedName.Info?.EndReference?.Name ?? (qualifiedName.HasSchema() ? qualifiedName.ObjectIdentifier.FullName2 : nameNode.FullName2)
					: nameNode.FullName2;
				result.RefTableName = context.Name;
				break;
			case ContextType.TableColumn when context.EndReference?.Parent?.Type == ContextType.Table:
				result.RefColumnName = context.Name;
				result.RefTableName = context.EndReference?.Parent.Name;
				break;
		}
	}

	/// <summary>
	/// Collects literal values into a string set, so duplicates are dropped. It takes the literal
	/// when-values of each CaseExpression2 whose ElseExpression is the parameter, and the literal
	/// right operands of BinaryExpression2 items with the parameter on the left inside
	/// ClauseListNode4 nodes.
	/// </summary>
	private static void FillAllowedValues(Statement definition, OptionFlagsNode declaration, TestParameter result)
	{
		string parameterName = declaration.Target.Name;
		var referencedValues = new HashSet<string>();
		var comparisonPredicates = from node in definition.GetAllChildrenRecursivelyOfType<CaseExpression2>()
								   where IsParameter(node.ElseExpression, parameterName)
								   select node;
		foreach (var comparisonPredicate in comparisonPredicates)
		{
			foreach (var expr in comparisonPredicate.WhenExpressions)
			{
				if (expr is LiteralNodeBase literal)
				{
					_ = referencedValues.Add(literal.GetName());
				}
			}
		}
		var comparisons = from node in definition.GetAllChildrenRecursivelyOfType<ClauseListNode4>()
						  where node.Items.Any(expr => expr is BinaryExpression2 binaryOperation && (IsParameter(binaryOperation.Left, parameterName)))
						  select node;
		foreach (var comparison in comparisons)
		{
			foreach (var expr in comparison.Items)
			{
				LiteralNodeBase? rightOperand;
				// Only items with the parameter on the left and a literal on the right contribute;
				// reversed comparisons are ignored.
				if (expr is not BinaryExpression2 binaryOperation || !IsParameter(binaryOperation.Left, parameterName) || (rightOperand = binaryOperation.Right as LiteralNodeBase) is null)
				{
					continue;
				}
				_ = referencedValues.Add(rightOperand.GetName());
			}
		}
		// With no matches AllowedValues stays unset rather than empty; matched values 'A', 'A' and
		// 'B' give two entries.
		if (referencedValues.Count > 0)
		{
			result.AllowedValues = referencedValues.ToList();
		}
	}

	private static OwnedList<OptionFlagsNode>? GetParameters(Statement statement)
		=> statement switch
		{
			CreateProcedureStatement procedureNode => procedureNode.ProcedureParameters,
			CreateFunctionStatement functionNode => functionNode.Parameters,
			_ => null,
		};

	private static ReferenceData? FindReference(Statement definition, OptionFlagsNode paramNode)
	{
		string paramName = paramNode.Target.Name;
		// A range match wins even when a plain comparison on the same parameter comes earlier in
		// the tree.
		return FindRangeReference(definition, paramName) ?? FindComparisonReference(definition, paramName);
	}

	private static ReferenceData? FindComparisonReference(Statement definition, string paramName)
	{
		// Returns the first comparison, in recursive search order, whose non-parameter side is a
		// table-bound name.
		foreach (BinaryExpression2 comparation in definition.GetAllChildrenRecursivelyOfType<BinaryExpression2>().Where((BinaryExpression2 expression) => IsParameter(expression.Left, paramName) || IsParameter(expression.Right, paramName)))
		{
			ReferenceData? result = CreateReference(comparation, paramName);
			if (result is not null)
			{
				return result;
			}
		}
		return null;
	}

	private static ReferenceData? FindRangeReference(Statement definition, string paramName)
	{
		foreach (TernaryExpression comparison in definition.GetAllChildrenRecursivelyOfType<TernaryExpression>().Where((TernaryExpression expression) => RangeUsesParameter(expression, paramName)))
		{
			ReferenceData? reference = CreateReference(comparison, paramName);
			if (reference is not null)
			{
				return reference;
			}
		}
		return null;
	}

	private static ReferenceData? CreateReference(BinaryExpression2 node, string paramName)
	{
		// Uses the right side when the left is the parameter and the left side otherwise, so a
		// parameter on the right pairs with the left operand.
		FullyQualifiedNameNode? variable = (IsParameter(node.Left, paramName) ? node.Right : node.Left) as FullyQualifiedNameNode;
		if (variable is null || !IsTableColumn(variable))
		{
			return null;
		}
		return new ReferenceData(variable, null, null, null);
	}

	private static ReferenceData? CreateReference(TernaryExpression comparison, string paramName)
	{
		FullyQualifiedNameNode? variable = GetRangeColumn(comparison, paramName);
		if (variable is null || !IsTableColumn(variable))
		{
			return null;
		}
		var reference = new ReferenceData(variable, null, null, null);
		// Example: with the parameter as Condition and ThenBranch t.lo and ElseBranch t.hi both
		// table columns, the column is t.lo and the result is Between from t.lo to t.hi; otherwise
		// the plain reference, with null bounds, is returned.
		FullyQualifiedNameNode? betweenStart = (SqlExpression.UnwrapJoinOperands(comparison.ThenBranch) as FullyQualifiedNameNode);
		var startFqn = ((betweenStart is not null && IsTableColumn(betweenStart)) ? betweenStart?.FullName2 : null);
		var betweenEnd = (SqlExpression.UnwrapJoinOperands(comparison.ElseBranch) as FullyQualifiedNameNode);
		var endFqn = ((betweenEnd is not null && IsTableColumn(betweenEnd)) ? betweenEnd?.FullName2 : null);
		if (startFqn is not null && endFqn is not null)
		{
			return (reference with
			{
				Type = ParameterOperatorType.Between,
				Start = startFqn,
				End = endFqn
			});
		}
		return reference;
	}

	private static bool IsTableColumn(FullyQualifiedNameNode? identifier)
	{
		// Unresolved names give false; the resolved end or its parent must be a table or table
		// column.
		bool isTableColumn = (identifier?.Info?.EndReference?.Type is ContextType.Table or ContextType.TableColumn
			|| identifier?.Info?.EndReference?.Parent?.Type is ContextType.Table or ContextType.TableColumn);
		return isTableColumn;
	}

	/// <summary>
	/// The SQL Server parser reads a variable in an expression as a SimpleName; a name node counts by
	/// its object part.
	/// </summary>
	private static bool IsParameter(SqlExpression condition, string paramName)
		=> SqlExpression.UnwrapJoinOperands(condition) switch
		{
			FullyQualifiedNameNode identifier => identifier.GetObjectName4().EqualsSimple(paramName),
			SimpleName variable => variable.Name.EqualsSimple(paramName),
			_ => false,
		};

	private static bool RangeUsesParameter(TernaryExpression comparison, string paramName)
		=> IsParameter(comparison.ThenBranch, paramName) || IsParameter(comparison.Condition, paramName) || IsParameter(comparison.ElseBranch, paramName);

	/// <summary>
	/// Picks the first operand in Then, Condition, Else order that is not the parameter; if that
	/// operand is not a name the result is null and later operands are not tried.
	/// </summary>
	private static FullyQualifiedNameNode? GetRangeColumn(TernaryExpression comparison, string paramName)
		=> !IsParameter(comparison.ThenBranch, paramName) ? SqlExpression.UnwrapJoinOperands(comparison.ThenBranch) as FullyQualifiedNameNode :
		   !IsParameter(comparison.Condition, paramName) ? SqlExpression.UnwrapJoinOperands(comparison.Condition) as FullyQualifiedNameNode :
		   !IsParameter(comparison.ElseBranch, paramName) ? SqlExpression.UnwrapJoinOperands(comparison.ElseBranch) as FullyQualifiedNameNode : null;

	/// <summary>
	/// A schema-qualified name is used as written; otherwise the object name is paired with a fixed
	/// schema name from StringResolver.
	/// </summary>
	private static FullyQualifiedName GetTypeName(FullyQualifiedNameNode identifier)
		=> !identifier.GetSchemaName4().IsNullOrEmpty() ? identifier.FullName2 : (new FullyQualifiedName(StringResolver.GetString(-322566374), identifier.ObjectIdentifier.Name));

	/// <summary>
	/// Several types collapse together, e.g. Money to Decimal, Time to DateTime and Bit to Binary;
	/// unlisted types give null, leaving Type unset.
	/// </summary>
	private static Meta.ColumnType? ToColumnType(DataType dataType)
		=> dataType switch
		{
			DataType.TinyInt => Meta.ColumnType.UI1,
			DataType.SmallInt => Meta.ColumnType.I2,
			DataType.Int => Meta.ColumnType.I4,
			DataType.BigInt => Meta.ColumnType.I8,
			DataType.Decimal or DataType.Money or DataType.SmallMoney => Meta.ColumnType.DECIMAL,
			DataType.Date => Meta.ColumnType.DATE,
			DataType.DateTime or DataType.DateTime2 or DataType.DateTimeOffset or DataType.SmallDateTime or DataType.Time => Meta.ColumnType.DATETIME,
			DataType.Binary or DataType.Bit => Meta.ColumnType.BINARY,
			DataType.UniqueIdentifier => Meta.ColumnType.GUID,
			DataType.Char or DataType.Geography or DataType.Geometry or DataType.NChar or DataType.NText or DataType.NVarchar or DataType.NVarcharMax or DataType.SqlVariant or DataType.SysName or DataType.Text or DataType.Varchar or DataType.VarcharMax or DataType.Xml => Meta.ColumnType.NVARCHAR,
			DataType.HierarchyId => Meta.ColumnType.AssemblyType,
			_ => null,
		};
}
