/*
 * Maps nodes one by one between the neutral Omni tree and the T-SQL tree, with a ToBase method for
 * each Omni node and a ToOmni method for the way back. Converters that produce T-SQL statements
 * return arrays, so callers can flatten nested bodies through TranspileStatements with SelectMany.
 * The reverse direction converts each child singly through ConvertStatement2. Expression children
 * go through TranslateExpression or ToOmniExpression, so each method handles only its own node
 * shape. Binary expressions carry most of the logic: variant paths, interval and date arithmetic,
 * exponentiation and bit shifts are rebuilt as function calls before the plain operator mapping is
 * tried.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Util.Extensions;
using Omni = Parser.Omni;
using OperatorType = Parser.Omni.OperatorType;
using Level2 = Parser.TSQL.Base;

internal partial class AstConverter
{
	/// <summary>
	/// Sets the converted type first, then lets FillInternalDataType copy the remaining details
	/// from the Omni definition onto the same node.
	/// </summary>
	protected virtual DataTypeReference ToBaseDataType (Omni.Ast.DataTypeDefinition value)
	{
		var definition = new DataTypeReference(value.TextRange);
		definition.SetDataType(ConvertDataType(value.Type));
		var result = definition;
		FillInternalDataType(value, result);
		return result;
	}

	// <summary>
	// Batch terminators ought to be tokens; this just makes it compatible with
	// arrays.
	// </summary>
	internal PassThroughStatement[] ToBaseBatchTerminator (Omni.Ast.BatchTerminator value)
	{
		// The node keeps only the source range; the one-element array lets it be flattened like
		// any other converted statement.
		var result = new PassThroughStatement(value.TextRange);
		return [result];
	}

	internal Omni.Ast.BatchTerminator ToOmniBatchTerminator (PassThroughStatement value)
	{
		return new Omni.Ast.BatchTerminator(value.TextRange);
	}

	internal StatementAndBlockNode ToBaseBeginAtomic (Omni.Ast.BeginAtomic value)
	{
		var result = new StatementAndBlockNode(value.TextRange);
		// Each child may become several T-SQL statements, so SelectMany flattens them while
		// keeping their original order.
		result.Statements.AddRange(
			value.Statements.SelectMany(statement => TranspileStatements(statement)));
		return result;
	}

	internal Omni.Ast.BeginAtomic ToOmniBeginAtomic (StatementAndBlockNode value)
	{
		var result = new Omni.Ast.BeginAtomic(value.TextRange);
		result.Statements = value
			.Statements
			.Select(statement => ConvertStatement2(statement))
			.ToArray();

		return result;
	}

	internal BoolOptionStatement[] ToBaseBeginTran (Omni.Ast.BeginTran value)
	{
		var result = new BoolOptionStatement(value.TextRange);
		// The transaction name is stored in Option and the mark description in Value;
		// ToOmniBeginTran reads the same slots back.
		result.Option = ToTsqlIdentifier(value.Transaction);
		result.WithOverride = value.WithMark;
		result.Value = ToBaseStringLiteral(value.MarkExpression);
		return [result];
	}

	internal Omni.Ast.BeginTran ToOmniBeginTran (BoolOptionStatement value)
	{
		return new Omni.Ast.BeginTran(value.TextRange)
		{
			Transaction = ToOmniIdentifier(value.Option),
			WithMark = value.WithOverride,
			MarkExpression = ToOmniStringLiteral(value.Value)
		};
	}

	internal BlockStatement[] ToBaseBeginTryCatch (Omni.Ast.BeginTryCatch value)
	{
		var tryCatch = new BlockStatement(value.TextRange);
		// Try statements go to Body and catch statements to Handler, and ToOmniBeginTryCatch reads
		// them from the same two lists.
		tryCatch.Body.AddRange(
			value.TryStatements.SelectMany(statement => TranspileStatements(statement)));
		tryCatch.Handler.AddRange(
			value.CatchStatements.SelectMany(statement => TranspileStatements(statement)));
		return [tryCatch];
	}

	internal Omni.Ast.BeginTryCatch ToOmniBeginTryCatch (BlockStatement value)
	{
		return new Omni.Ast.BeginTryCatch(value.TextRange)
		{
			TryStatements = value
				.Body
				.Select(statement => ConvertStatement2(statement))
				.ToArray(),
			CatchStatements = value
				.Handler
				.Select(statement => ConvertStatement2(statement))
				.ToArray()
		};
	}

	internal TernaryExpression ToBaseBetweenExpression (Omni.Ast.BetweenExpression value)
	{
		// BETWEEN is carried by a three-operand node: Condition holds the tested value, ThenBranch
		// the lower bound and ElseBranch the upper bound, with negation kept as a flag, so x NOT
		// BETWEEN 1 AND 5 gives Condition x, ThenBranch 1, ElseBranch 5, negated.
		var predicate = new TernaryExpression(value.TextRange);
		predicate.SetNegated(value.Negated);
		predicate.Condition = TranslateExpression(value.Expression);
		predicate.ThenBranch = TranslateExpression(value.LeftExpression);
		predicate.ElseBranch = TranslateExpression(value.RightExpression);
		return predicate;
	}

	internal Omni.Ast.BetweenExpression ToOmniBetweenExpression (TernaryExpression value)
	{
		return new Omni.Ast.BetweenExpression(value.TextRange)
		{
			Expression = ToOmniExpression(value.Condition),
			Negated = value.GetNegated(),
			LeftExpression = ToOmniExpression(value.ThenBranch),
			RightExpression = ToOmniExpression(value.ElseBranch)
		};
	}

	internal SqlExpression ToBaseBinaryExpression (Omni.Ast.BinaryExpression value)
	{
		// The order of the checks matters: variant paths, then intervals, then date operands, and
		// only then the generic mapping, because ToBaseOperatorType throws for operators missing
		// from its table, such as VariantPath.
		if (value.OperatorType == OperatorType.VariantPath)
		{
			return BuildVariantPathCall(value);
		}

		if ((value.OperatorType is OperatorType.Addition or OperatorType.Subtraction)
			&& value.RightExpression is Omni.Ast.IntervalExpression rightInterval)
		{
			// For d + INTERVAL or d - INTERVAL the interval parts are applied to d; the flag asks
			// for them to be subtracted.
			return ExpandIntervalArithmetic(value.LeftExpression, rightInterval, value.OperatorType == OperatorType.Subtraction, value.TextRange);
		}

		if ((value.OperatorType is OperatorType.Addition or OperatorType.Subtraction)
			&& value.LeftExpression is Omni.Ast.IntervalExpression leftInterval
			&& value.OperatorType == OperatorType.Addition)
		{
			// INTERVAL + d is handled as d + INTERVAL; INTERVAL - d is not rewritten here and
			// falls through to the later checks.
			return ExpandIntervalArithmetic(value.RightExpression, leftInterval, false, value.TextRange);
		}

		if (value.OperatorType is OperatorType.Addition or OperatorType.Subtraction)
		{
			// Whether each side is a date picks DATEDIFF or DATEADD; when neither side is a date,
			// or both are with addition, or a number is minus a date, the expression falls through
			// to the plain operator.
			var leftIsDate = IsDateTimeExpression(value.LeftExpression);
			var rightIsDate = IsDateTimeExpression(value.RightExpression);
			if (value.OperatorType == OperatorType.Subtraction && leftIsDate && rightIsDate)
			{
				// d1 - d2 becomes DATEDIFF(DAY, d2, d1), with the operands swapped because
				// DATEDIFF subtracts its second date argument from its third.
				return TranslateExpression(Omni.Ast.StandardFunctionExpression.Build(
					"DATEDIFF",
					[
						Omni.Ast.FullName.Build("DAY"),
						value.RightExpression,
						value.LeftExpression
					]));
			}
			else if (leftIsDate && !rightIsDate)
			{
				// d - 5 is rewritten as d + (-5), so one DATEADD form covers both operators:
				// DATEADD(DAY, -5, d).
				var modified = value.OperatorType == OperatorType.Subtraction
					? NegateOperand(value.RightExpression, value.TextRange)
					: value.RightExpression;
				return TranslateExpression(Omni.Ast.StandardFunctionExpression.Build(
					"DATEADD",
					[
						Omni.Ast.FullName.Build("DAY"),
						modified,
						value.LeftExpression
					]));
			}
			else if (rightIsDate && !leftIsDate && value.OperatorType == OperatorType.Addition)
			{
				// 5 + d keeps the number as the amount and the date as the base: DATEADD(DAY, 5,
				// d).
				return TranslateExpression(Omni.Ast.StandardFunctionExpression.Build(
					"DATEADD",
					[
						Omni.Ast.FullName.Build("DAY"),
						value.LeftExpression,
						value.RightExpression
					]));
			}
		}

		// Both operands are translated once, before the special cases, so every remaining branch
		// reuses the same T-SQL subtrees.
		var leftExpression = TranslateExpression(value.LeftExpression);
		var rightExpression = TranslateExpression(value.RightExpression);

		// Special case for some operators
		if (value.OperatorType == OperatorType.Exponentiation)
		{
			// Exponentiation has no operator in the target table, so a raised to b becomes
			// POWER(a, b).
			return BuildFunctionCall(value.TextRange, "POWER", leftExpression, rightExpression);
		}

		if (value.OperatorType == OperatorType.BitwiseShiftLeft)
		{
			// A left shift by n is a multiplication by 2 to the n: x shifted left by 3 becomes x *
			// POWER(2, 3), that is x * 8.
			var power = BuildFunctionCall(value.TextRange, "POWER", BuildIntegerLiteral(value.TextRange, 2), rightExpression);
			var shifted = new BinaryExpression2(value.TextRange)
			{
				Left = leftExpression,
				Right = power
			};
			shifted.SetOperatorType(Level2.OperatorType.Multiplication);
			return shifted;
		}

		if (value.OperatorType == OperatorType.BitwiseShiftRight)
		{
			// A right shift by n becomes a division by 2 to the n, so x shifted right by 3 becomes
			// x / POWER(2, 3).
			var power = BuildFunctionCall(value.TextRange, "POWER", BuildIntegerLiteral(value.TextRange, 2), rightExpression);
			var shifted = new BinaryExpression2(value.TextRange)
			{
				Left = leftExpression,
				Right = power
			};
			shifted.SetOperatorType(Level2.OperatorType.Division);
			return shifted;
		}

		// Regular carrying on...
		var binary = new BinaryExpression2(value.TextRange)
		{
			Left = leftExpression,
			Right = rightExpression
		};
		// Everything else maps operator for operator; Concatenation and IntegerDivision are folded
		// into Addition and Division by the table.
		binary.SetOperatorType(ToBaseOperatorType(value.OperatorType));
		return binary;
	}

	private SqlExpression BuildVariantPathCall (Omni.Ast.BinaryExpression expr)
	{
		// Segments are collected from the outermost node inward and inserted at the front, so they
		// end up in source order.
		var pathSegments = new List<string>();
		Omni.Ast.Expression current = expr;

		// The loop walks down the left side only: for ((x op a) op b) it inserts b, then a, giving
		// [a, b], and stops at x, which becomes the base expression.
		while (current is Omni.Ast.BinaryExpression binary && binary.OperatorType == OperatorType.VariantPath)
		{
			pathSegments.Insert(0, ExtractPathSegment(binary.RightExpression));
			current = binary.LeftExpression;
		}

		var baseExpression = TranslateExpression(current);
		// The segments are joined with slashes inside parentheses, so the example above becomes
		// XPATH(x) with the literal text (a/b) as second argument.
		var pathLiteral = new QuotedStringLiteral(
			$"({string.Join("/", pathSegments)})",
			expr.TextRange);

		return BuildFunctionCall(expr.TextRange, "XPATH", baseExpression, pathLiteral);
	}

	static string ExtractPathSegment (Omni.Ast.Expression expression)
	{
		// Names give their object name, string literals lose their surrounding single quotes,
		// integers keep their text, and a null name or any other node gives an empty segment.
		return expression switch
		{
			Omni.Ast.FullName fullName => fullName.Obj?.Name ?? string.Empty,
			Omni.Ast.Identifier index => index.Name ?? string.Empty,
			Omni.Ast.StringLiteral stringLiteral => stringLiteral.ValueText.Trim('\''),
			Omni.Ast.IntegerLiteral integerLiteral => integerLiteral.ValueText,
			_ => string.Empty
		};
	}

	private SqlExpression BuildCollectionItemCall (Omni.Ast.CollectionItem expr)
	{
		var expression = TranslateExpression(expr.Expression);
		// Each index is formatted as its string form inside angle brackets and the results are
		// concatenated with no separator, so indexes 1 and 2 give the text (<1><2>); a null index
		// list gives ().
		var xml = $"({string.Join(string.Empty, (expr.Indexes ?? []).Select(index => $"<{index}>"))})";
		return BuildFunctionCall(expr.TextRange, "XPATH", expression, new QuotedStringLiteral(xml, expr.TextRange));
	}

	internal Level2.OperatorType ToBaseOperatorType (OperatorType value)
	{
		// Operators missing from this table, among them VariantPath, Exponentiation and the bit
		// shifts, throw ArgumentOutOfRangeException, which is why ToBaseBinaryExpression handles
		// those before calling it.
		return value switch
		{
			OperatorType.Addition => Level2.OperatorType.Addition,
			OperatorType.Subtraction => Level2.OperatorType.Subtraction,
			OperatorType.Multiplication => Level2.OperatorType.Multiplication,
			OperatorType.Division => Level2.OperatorType.Division,
			OperatorType.Equality => Level2.OperatorType.Equality,
			OperatorType.Inequality => Level2.OperatorType.Inequality,
			OperatorType.GreaterThan => Level2.OperatorType.GreaterThan,
			OperatorType.LessThan => Level2.OperatorType.LessThan,
			OperatorType.GreaterThanOrEqual => Level2.OperatorType.GreaterThanOrEqual,
			OperatorType.LessThanOrEqual => Level2.OperatorType.LessThanOrEqual,
			OperatorType.And => Level2.OperatorType.And,
			OperatorType.Or => Level2.OperatorType.Or,
			OperatorType.BitwiseAnd => Level2.OperatorType.BitwiseAnd,
			OperatorType.Modulo => Level2.OperatorType.Modulo,
			OperatorType.BitwiseOr => Level2.OperatorType.BitwiseOr,
			OperatorType.BitwiseXor => Level2.OperatorType.BitwiseXor,
			OperatorType.NotGreaterThan => Level2.OperatorType.NotGreaterThan,
			OperatorType.NotLessThan => Level2.OperatorType.NotLessThan,
			// The old-style join operators cross back, as ToOmniOperatorType crossed them.
			OperatorType.OldStyleLeftJoin => Level2.OperatorType.OldStyleRightJoin,
			OperatorType.OldStyleRightJoin => Level2.OperatorType.OldStyleLeftJoin,
			OperatorType.Concatenation => Level2.OperatorType.Addition,
			OperatorType.IntegerDivision => Level2.OperatorType.Division,
			_ => throw new ArgumentOutOfRangeException(
				nameof(value),
				value,
				$"Can't map BinaryExpression's OperatorType of {value} to T-SQL.")
		};
	}

	static Omni.Ast.Expression NegateOperand (Omni.Ast.Expression expression, TextRange range)
	{
		// An integer literal is negated directly: text 7 gives the literal -7. Text that
		// int.TryParse rejects, such as a value beyond the int range, takes the general form
		// below.
		if (expression is Omni.Ast.IntegerLiteral integer
			&& integer.ValueText != null
			&& int.TryParse(integer.ValueText, out int value))
		{
			return Omni.Ast.IntegerLiteral.Build(value * -1);
		}

		// Any other operand becomes 0 - expression, which TranslateExpression later emits as an
		// ordinary subtraction.
		return new Omni.Ast.BinaryExpression(range)
		{
			LeftExpression = LiteralFactory.CreateIntegerZero(range),
			OperatorType = OperatorType.Subtraction,
			RightExpression = expression
		};
	}

	private SqlExpression ExpandIntervalArithmetic (Omni.Ast.Expression expression, Omni.Ast.IntervalExpression interval, bool negate, TextRange range)
	{
		// The state starts out holding the original expression; each AppendArgument call receives
		// it by reference, so it can replace that expression for its interval part.
		var state = new FunctionArgumentState
		{
			hasValue = negate,
			range = range,
			expression = expression
		};

		// The parts are passed from years down to seconds, each with the unit name it belongs to.
		AppendArgument("YEAR", interval.Years, ref state);
		AppendArgument("MONTH", interval.Months, ref state);
		AppendArgument("DAY", interval.Days, ref state);
		AppendArgument("HOUR", interval.Hours, ref state);
		AppendArgument("MINUTE", interval.Minutes, ref state);
		AppendArgument("SECOND", interval.Seconds, ref state);

		// If the state still holds the very same object, no part replaced it, so conversion stops
		// with an error instead of silently dropping the interval.
		if (ReferenceEquals(state.expression, expression))
		{
			throw new TranspilationNotImplementedException(
				"Date/time intervals must be static (YM, HS) values when used freely (outside of DATEADD/DATEDIFF) in SQL.");
		}

		// The rebuilt expression is still an Omni tree, so it goes through TranslateExpression
		// like any other operand.
		return TranslateExpression(state.expression);
	}

	private QueryOptionsNode BuildFunctionCall (TextRange range, string functionName, params SqlExpression[] parameters)
	{
		// The name is built from the plain string, and each argument is wrapped in a WrappedNode6
		// and added to Options in the order given, so POWER(2, n) keeps 2 as its first argument.
		var result = new QueryOptionsNode(range)
		{
			Name = FullyQualifiedNameNode.CreateFromObject(functionName)
		};

		foreach (var parameter in parameters)
		{
			result.Options.Add(new WrappedNode6(range) { Operand = parameter });
		}

		return result;
	}

	private NumericLiteral BuildIntegerLiteral (TextRange range, long value)
	{
		// Invariant culture keeps the digits and minus sign free of locale formatting, so -8 is
		// written as -8 on every machine.
		return new NumericLiteral(value.ToString(System.Globalization.CultureInfo.InvariantCulture), range);
	}

	/// <summary>
	/// Transforms T-SQL back to Omni.
	/// </summary>
	internal Omni.Ast.Expression ToOmniBinaryExpression (BinaryExpression2 value)
	{
		// When the right side is a QuantifiedComparison, the left side and the mapped operator go
		// to BuildQuantifiedPredicate instead of forming a plain binary node.
		if (value.Right is QuantifiedComparison quantified)
		{
			return BuildQuantifiedPredicate(value.Left, ToOmniOperatorType(value.GetOperatorType()), quantified);
		}

		return new Omni.Ast.BinaryExpression(value.TextRange)
		{
			LeftExpression = ToOmniExpression(value.Left),
			RightExpression = ToOmniExpression(value.Right),
			OperatorType = ToOmniOperatorType(value.GetOperatorType())
		};
	}

	/// <summary>
	/// Transforms T-SQL back to Omni.
	/// </summary>
	internal Omni.Ast.Block ToOmniBlock (StatementBlock3 value)
	{
		return new Omni.Ast.Block(value.TextRange)
		{
			Declare = null,
			Statements = value
				.Statements
				.Select(statement => ConvertStatement2(statement))
				.ToArray(),
			CatchStatements = null,
			ExceptionHandler = null
		};
	}

	/// <summary>
	/// Transforms Omni to T-SQL.
	/// </summary>
	internal StatementBlock3[] ToBaseBlock (Omni.Ast.Block value)
	{
		var result = new StatementBlock3(value.TextRange);

		// Declare variables in the block header
		var declarations = value.Declare?.Items;
		// Only VariableDeclaration items of the declare section are emitted, and they come before
		// the block's statements, so every variable is declared before its first use.
		if (declarations != null && declarations.Length > 0)
		{
			foreach (var declaration in declarations.OfType<Omni.Ast.VariableDeclaration>())
			{
				result.Statements.AddRange(ToInternalDeclare(declaration));
			}
		}

		result.Statements.AddRange(value.Statements.SelectMany(statement => TranspileStatements(statement)));
		return [result];
	}

	internal Omni.Ast.BooleanLiteral ToOmniBooleanLiteral (GenericNode value)
	{
		// The literal text passes unchanged in both directions: the T-SQL node's name becomes the
		// Omni value text, and ToBaseBooleanLiteral does the reverse.
		return new Omni.Ast.BooleanLiteral(value.GetName(), value.TextRange);
	}

	internal GenericNode ToBaseBooleanLiteral (Omni.Ast.BooleanLiteral value)
	{
		return new GenericNode(value.ValueText, value.TextRange);
	}

	internal PlainStatement2[] ToBaseBreak (Omni.Ast.Break value)
	{
		var result = new PlainStatement2(value.TextRange);
		return [result];
	}

	internal Omni.Ast.Break ToOmniBreak (PlainStatement2 value)
	{
		return new Omni.Ast.Break(value.TextRange);
	}

	internal Omni.Ast.BuiltInFunctionWithoutParameters ToOmniBuiltInFunction (WrappedExpressionNode value)
	{
		return new Omni.Ast.BuiltInFunctionWithoutParameters(value.TextRange)
		{
			// Parser generates this as an identifier instead of as a FullName, hence the usage of
			// AsFullName() to avoid having to supply special converter logic here.
			Name = this.ToOmniIdentifier(value.Inner9).AsFullName()
		};
	}

	internal virtual WrappedExpressionNode ToBaseBuiltInFunction (Omni.Ast.BuiltInFunctionWithoutParameters value)
	{
		var name = this.ToInternalFullName(value.Name).ObjectIdentifier;
		// CURRENT_USER and USER_NAME, matched without regard to case, are both renamed to
		// SUSER_SNAME on the converted identifier; any other name passes through as it is.
		if (name?.Name?.Equals("CURRENT_USER", StringComparison.OrdinalIgnoreCase) is true
			|| name?.Name?.Equals("USER_NAME", StringComparison.OrdinalIgnoreCase) is true)
		{
			name.Name = "SUSER_SNAME";
		}

		return new WrappedExpressionNode(value.TextRange) { Inner9 = name };
	}

	internal BulkInsertStatement2 ToBaseBulkInsert (Omni.Ast.BulkInsert value)
	{
		// The table or view name goes to Head and the data file path to Tail, and ToOmniBulkInsert
		// reads them back from the same slots.
		return new BulkInsertStatement2(value.TextRange)
		{
			Head = ToInternalFullName(value.TableOrViewName),
			Tail = ToBaseStringLiteral(value.DataFile)
		};
	}

	internal Omni.Ast.BulkInsert ToOmniBulkInsert (BulkInsertStatement2 value)
	{
		return new Omni.Ast.BulkInsert(value.TextRange)
		{
			TableOrViewName = ToOmniFullName(value.Head),
			DataFile = ToOmniStringLiteral(value.Tail)
		};
	}

	internal TypedNodeBase ToBaseCastFunction (Omni.Ast.CastFunction value)
	{
		var expression = value.Expression;
		// A condition has no value to cast, so it is first turned into CASE WHEN condition THEN 1
		// ELSE 0 END; a cast of a = b therefore yields 1 or 0.
		if (IsConditionExpression(expression))
		{
			expression = new Omni.Ast.SearchedCaseExpression(value.TextRange)
			{
				Expressions = [expression],
				Results = [LiteralFactory.CreateIntegerOne(value.TextRange)],
				ElseResult = LiteralFactory.CreateIntegerZero(value.TextRange)
			};
		}

		// Rounding wraps the expression after any CASE wrapping, so a rounding cast gives
		// CAST(ROUND(expr, 0) AS type); a null expression is left unwrapped.
		if (value.RoundsToNearestInteger && expression is not null)
		{
			expression = Omni.Ast.StandardFunctionExpression.Build(
				"ROUND",
				[
					expression,
					LiteralFactory.CreateIntegerZero(value.TextRange)
				]);
		}

		// The try form uses a HeadBodyNode and the plain form a TypedPairNode, both holding the
		// translated expression and the converted type; ToOmniCastFunction reads only the
		// TypedPairNode form.
		if (value.IsTry)
		{
			var tryCast = new HeadBodyNode(value.TextRange);
			tryCast.Head = TranslateExpression(expression);
			tryCast.Body = ToBaseDataType(value.DataType);
			return tryCast;
		}

		return new TypedPairNode(value.TextRange)
		{
			Key = TranslateExpression(expression),
			Value = ToBaseDataType(value.DataType)
		};
	}

	internal Omni.Ast.Expression WrapConditionAsCase (Omni.Ast.Expression value)
	{
		// Non-conditions are returned as the same object; conditions get the same CASE wrapping
		// that ToBaseCastFunction applies.
		if (!IsConditionExpression(value))
		{
			return value;
		}

		// Convert the expression to an integer first; a CASE expression works in all cases
		// (constants, columns, subqueries)
		return new Omni.Ast.SearchedCaseExpression(value.TextRange)
		{
			Expressions = [value],
			Results = [LiteralFactory.CreateIntegerOne(value.TextRange)],
			ElseResult = LiteralFactory.CreateIntegerZero(value.TextRange)
		};
	}

	/// <summary>
	/// Whether the expression is a condition (yields a boolean) rather than a value.
	/// </summary>
	static bool IsConditionExpression (Omni.Ast.Expression value)
	{
		// A parenthesized group with exactly one non-null element is judged by that element, so
		// ((a = b)) counts as a condition, while a group of several elements never does.
		return value switch
		{
			Omni.Ast.ParenthesizedExpression { Expressions: [{ } expression] } => IsConditionExpression(expression),
			Omni.Ast.ParenthesizedExpression => false,

			// Comparisons produce booleans
			Omni.Ast.BinaryExpression binary => binary.OperatorType is
				OperatorType.Equality or OperatorType.Inequality or OperatorType.GreaterThan or
				OperatorType.LessThan or OperatorType.GreaterThanOrEqual or OperatorType.LessThanOrEqual or
				OperatorType.And or OperatorType.Or or
				OperatorType.NotGreaterThan or OperatorType.NotLessThan,

			Omni.Ast.LikeExpression
				or Omni.Ast.IsNullExpression
				or Omni.Ast.InPredicate
				or Omni.Ast.ExistsPredicate
				or Omni.Ast.BetweenExpression
				or Omni.Ast.IsDistinctFromExpression => true,

			_ => false
		};
	}

	internal Omni.Ast.CastFunction ToOmniCastFunction (TypedPairNode value)
	{
		return new Omni.Ast.CastFunction(value.TextRange)
		{
			Expression = ToOmniExpression(value.Key),
			DataType = ToOmniDataType(value.Value)
		};
	}

	internal ClauseListNode ToBaseChainedMethodCall (Omni.Ast.ChainedMethodCall value)
	{
		var result = new ClauseListNode(value.TextRange)
		{
			Header = TranslateExpression(value.Expression)
		};

		// Each call in the chain is converted as a standard function and appended in order; a null
		// or empty list leaves only the header.
		if (value.Calls is {Length: > 0})
		{
			foreach (var call in value.Calls)
			{
				result.Entries.Add(this.ToInternalStandardFunction(call));
			}
		}

		return result;
	}

	internal Omni.Ast.Expression ToOmniChainedMethodCall (ClauseListNode value)
	{
		// If it looks like an XML cast, treat it as an XML cast.
		if (value.Entries is {Count: 1} calls
			&& calls[0] is {} call
			&& call.Name.GetObjectName4() is {} name
			&& name.EqualsSimple("VALUE")
			&& call.Options is {Count: 2} parameters
			&& parameters[0]?.Operand is QuotedStringLiteral path
			&& parameters[1]?.Operand is QuotedStringLiteral type
			&& IsKnownSqlTypeName(type.GetName()))
		{
			// This branch needs exactly one call named VALUE with two quoted string arguments, the
			// second a known SQL type name, as in x.VALUE('(/a)[1]', 'int'); anything else stays a
			// chained method call.
			return new Omni.Ast.XmlCastFunction(value.TextRange)
			{
				Expression = ToOmniExpression(value.Header),
				XPath = ToOmniExpression(path),
				DataType = ParseDataTypeDefinition(type.GetName())
			};
		}

		return new Omni.Ast.ChainedMethodCall(value.TextRange)
		{
			Expression = ToOmniExpression(value.Header),
			Calls = value.Entries.Select(this.ToOmniStandardFunction).ToArray()
		};
	}

	internal ChildFiveNode ToBaseCharIndex (Omni.Ast.CharIndexFunction value)
	{
		// First and Second hold the two expressions, Third and Fourth their collations, and Fifth
		// the start location; ToOmniCharIndex reads the same slots.
		var result = new ChildFiveNode(value.TextRange);
		result.First = TranslateExpression(value.Expression1);
		result.Third = this.ToTsqlIdentifier(value.Collation1);
		result.Second = TranslateExpression(value.Expression2);
		result.Fourth = this.ToTsqlIdentifier(value.Collation2);
		result.Fifth = TranslateExpression(value.StartLocation);
		return result;
	}

	internal Omni.Ast.CharIndexFunction ToOmniCharIndex (ChildFiveNode value)
	{
		return new Omni.Ast.CharIndexFunction(value.TextRange)
		{
			Expression1 = ToOmniExpression(value.First),
			Collation1 = this.ToOmniIdentifier(value.Third),
			Collation2 = this.ToOmniIdentifier(value.Fourth),
			Expression2 = ToOmniExpression(value.Second),
			StartLocation = ToOmniExpression(value.Fifth)
		};
	}

	internal FlaggedChildNode ToBaseCheckConstraint (Omni.Ast.CheckConstraint value)
	{
		var result = new FlaggedChildNode(value.TextRange);
		result.Operand = TranslateExpression(value.Expression);
		// The flag records NOT FOR REPLICATION and is read back through IsFlagged.
		result.SetFlagged(value.NotForReplication);
		return result;
	}

	internal Omni.Ast.CheckConstraint ToOmniCheckConstraint (FlaggedChildNode value)
	{
		return new Omni.Ast.CheckConstraint(value.TextRange)
		{
			Expression = ToOmniExpression(value.Operand),
			NotForReplication = value.IsFlagged()
		};
	}

	internal CheckpointStatement[] ToBaseCheckpoint (Omni.Ast.Checkpoint value)
	{
		var result = new CheckpointStatement(value.TextRange)
		{
			Content = TranslateExpression(value.Duration)
		};

		return [result];
	}

	internal Omni.Ast.Checkpoint ToOmniCheckpoint (CheckpointStatement value)
	{
		return new Omni.Ast.Checkpoint(value.TextRange)
		{
			Duration = ToOmniExpression(value.Content)
		};
	}

	internal FlaggedStatement2[] ToBaseCloseCursor (Omni.Ast.CloseCursor value)
	{
		var result = new FlaggedStatement2(value.TextRange);
		// The cursor name goes to Body and the global setting to the enabled flag, which
		// ToOmniCloseCursor reads back.
		result.Body = ToTsqlIdentifier(value.CursorName);
		result.SetEnabled(value.Global);
		return [result];
	}

	internal Omni.Ast.CloseCursor ToOmniCloseCursor (FlaggedStatement2 value)
	{
		return new Omni.Ast.CloseCursor(value.TextRange)
		{
			CursorName = this.ToOmniIdentifier(value.Body),
			Global = value.IsEnabled()
		};
	}

	protected virtual ColumnDefinitionNode2 ToBaseColumnDefinition (Omni.Ast.ColumnDefinition value)
	{
		// The Omni computed expression is carried in the Collation slot and the column index in
		// Constraints; ToOmniColumnDefinition reads both from the same slots.
		return new ColumnDefinitionNode2(value.TextRange)
		{
			Name = this.ToTsqlIdentifier(value.Name),
			DataType = this.ToBaseDataType(value.DataType),
			Collation = TranslateExpression(value.ComputedExpression),
			Constraints = this.ToBaseColumnIndex(value.Index)
		};
	}

	/// <summary>
	/// Writes back onto column what a dialect's ToOmniColumnDefinition split out: Nullability
	/// constraints set the nullability flag (a name goes to DefaultConstraint), other constraints
	/// become options through the dialect's toConstraint, an Identity attribute sets Extra (the last
	/// one wins) and a Default attribute becomes a Default option on a node from newOption.
	/// </summary>
	protected ColumnDefinitionNode2 WithColumnConstraints (ColumnDefinitionNode2 column, Omni.Ast.ColumnDefinition value,
		Func<Omni.Ast.ColumnConstraint, ColumnConstraintNode> toConstraint, Func<TextRange, ColumnConstraintNode> newOption)
	{
		foreach (var constraint in value.Constraints)
		{
			if (constraint.Type == Omni.ColumnConstraintType.Nullability)
			{
				column.SetNullability(constraint.NotNull ? Level2.NullabilityType.NotNull : Level2.NullabilityType.Null);
				if (constraint.Name != null) column.DefaultConstraint = ToInternalFullName(constraint.Name.AsFullName());
			}
			else
				column.Options.Add(toConstraint(constraint));
		}
		foreach (var attr in value.Attributes)
		{
			if (attr.Type == Omni.ColumnAttributeType.Identity && attr.Identity != null)
				column.Extra = ToTsqlIdentityFunction(attr.Identity);
			else if (attr.Type == Omni.ColumnAttributeType.Default)
			{
				var option = newOption(attr.TextRange);
				option.SetConstraintType(Level2.ColumnConstraintType.Default);
				option.Reference = new NotForReplicationClause(attr.TextRange) { Option = TranslateExpression(attr.DefaultExpression) };
				column.Options.Add(option);
			}
		}
		return column;
	}

	/// <summary>
	/// Seed goes to LowerBound and increment to UpperBound, which is the pairing
	/// ToOmniIdentityFunction reads back.
	/// </summary>
	private FramePair ToTsqlIdentityFunction (Omni.Ast.IdentityFunction value) => new FramePair(value.TextRange)
	{
		LowerBound = TranslateExpression(value.Seed),
		UpperBound = TranslateExpression(value.Increment)
	};

	protected virtual Omni.Ast.ColumnDefinition ToOmniColumnDefinition (ColumnDefinitionNode2 value)
	{
		var constraints = new List<Omni.Ast.ColumnConstraint>();
		var attributes = new List<Omni.Ast.ColumnAttribute>();

		// Add the properties, much as T-SQL does
		var defaultValue = value
			.Options
			.FirstOrDefault(constraint => constraint.Reference != null)
			?.Reference;

		// Only the first option with a non-null Reference becomes the default, and its Option
		// supplies the default expression; later such options are ignored.
		if (defaultValue != null)
		{
			attributes.Add(new Omni.Ast.ColumnAttribute(defaultValue.TextRange)
			{
				DefaultExpression = ToOmniExpression(defaultValue.Option),
				Type = Omni.ColumnAttributeType.Default
			});
		}

		// A non-null Extra becomes an Identity attribute, added after any default, so the
		// attribute order is default first, then identity.
		if (value.Extra != null)
		{
			attributes.Add(new Omni.Ast.ColumnAttribute(value.Extra.TextRange)
			{
				Identity = this.ToOmniIdentityFunction(value.Extra),
				Type = Omni.ColumnAttributeType.Identity
			});
		}

		return new Omni.Ast.ColumnDefinition(value.TextRange)
		{
			Name = this.ToOmniIdentifier(value.Name),
			DataType = this.ToOmniDataType(value.DataType),
			ComputedExpression = ToOmniExpression(value.Collation),
			Index = this.ToOmniColumnIndex(value.Constraints),
			Constraints = constraints.ToArray(),
			Attributes = attributes.ToArray()
		};
	}

	internal FlaggedNode? ToBaseColumnIndex (Omni.Ast.ColumnIndex? value)
	{
		// A column without an index maps to null, and ToOmniColumnIndex maps null back to null.
		if (value == null)
		{
			return null;
		}

		var result = new FlaggedNode(value.TextRange);
		result.Name = this.ToInternalFullName(value.Name);
		result.SetFlagged(value.Clustered);
		// Index columns are converted as sort items and keep their order.
		result.Options.AddRange(
			value.Columns.Select(column => ToBaseSortItem(column))
		);

		return result;
	}

	internal Omni.Ast.ColumnIndex? ToOmniColumnIndex (FlaggedNode? value)
	{
		if (value == null)
		{
			return null;
		}

		return new Omni.Ast.ColumnIndex(value.TextRange)
		{
			Name = this.ToOmniFullName(value.Name),
			Columns = value.Options.Select(column => this.ToOmniSortItem(column)).ToArray(),
			Clustered = value.IsFlagged()
		};
	}
}
