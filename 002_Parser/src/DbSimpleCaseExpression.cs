/*
 * Represents a simple CASE expression in the Db2 tree and converts it to and from the shared Omni
 * expression tree. The Omni-based constructor converts the selector, each condition, each result
 * and the else branch with DbExpression.FromOmniExpression, attaching them through re-parenting
 * setters and owned lists. BuildOmniCase goes the other way with AsOmniExpression and turns the
 * lists into arrays in their existing order. A period specification node follows the same pattern,
 * with two kind values and five optional time expressions.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;
using DbExpression = Parser.Db2.Ast.Expression;
using OmniExpression = Parser.Omni.Ast.Expression;
using OmniSimpleCaseExpression = Parser.Omni.Ast.SimpleCaseExpression;

internal sealed class DbSimpleCaseExpression : ExpressionBase
{
	private OwnedList<DbExpression> _conditions;
	private OwnedList<DbExpression> _results;
	private DbExpression _selector;
	private DbExpression _elseResult;

	/// <summary>
	/// Chains to the range constructor first, so the node already carries the Omni expression's
	/// text range before any child is attached.
	/// </summary>
	internal DbSimpleCaseExpression(OmniSimpleCaseExpression expression) : this(expression.TextRange)
	{
		Selector = DbExpression.FromOmniExpression(expression.Selector);
		// Conditions and Results are filled separately, each through Select, which keeps source
		// order. The i-th condition and the i-th result therefore stay at the same index.
		Conditions.AddRange(expression.Conditions.Select(condition => DbExpression.FromOmniExpression(condition)));
		Results.AddRange(expression.Results.Select(result => DbExpression.FromOmniExpression(result)));
		ElseResult = DbExpression.FromOmniExpression(expression.ElseResult);
	}

	public DbSimpleCaseExpression(TextRange range) : base(range) { }

	/// <summary>
	/// Selector is dereferenced without a null check, so it must be set before conversion. A null
	/// ElseResult becomes a null else branch. Conditions and Results are read through their
	/// properties, so a node that was never filled yields empty arrays.
	/// </summary>
	internal OmniSimpleCaseExpression BuildOmniCase()
	{
		return new OmniSimpleCaseExpression(TextRange)
		{
			Selector = Selector.AsOmniExpression(),
			Conditions = Conditions.Select(condition => condition.AsOmniExpression()).ToArray(),
			Results = Results.Select(result => result.AsOmniExpression()).ToArray(),
			ElseResult = ElseResult?.AsOmniExpression(),
		};
	}

	/// <summary>
	/// Each call builds a new Omni object. Nothing is cached between calls.
	/// </summary>
	public override OmniExpression AsOmniExpression()
	{
		return BuildOmniCase();
	}

	[Child]
	internal DbExpression Selector
	{
		get { return _selector; }
		set
		{
			_selector = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DbExpression ElseResult
	{
		get { return _elseResult; }
		set
		{
			_elseResult = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<DbExpression> Conditions
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _conditions ??= new OwnedList<DbExpression>(this); }
	}

	[Child]
	internal OwnedList<DbExpression> Results
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _results ??= new OwnedList<DbExpression>(this); }
	}

	public override string NodeName => StringResolver.GetString(-322515443);

	/// <summary>
	/// Visit order is Selector, ElseResult, then all conditions, then all results. The else branch
	/// is therefore visited before the WHEN parts.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Selector != null) { visitor.Visit(Selector); }
		if (ElseResult != null) { visitor.Visit(ElseResult); }
		if (Conditions != null) { foreach (var el in Conditions) { if (el != null) { visitor.Visit(el); } } }
		if (Results != null) { foreach (var el in Results) { if (el != null) { visitor.Visit(el); } } }
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}

/// <summary>
/// Stores a time kind and a period kind as plain values, plus start time, end time, offset,
/// interval and precision as optional Db2 expression children.
/// </summary>
internal sealed class PeriodSpecification : AstNode
{
	private PeriodSpecificationTime _timeKind;
	private PeriodSpecificationType _periodKind;
	private DbExpression _startTime;
	private DbExpression _endTime;
	private DbExpression _offset;
	private DbExpression _interval;
	private DbExpression _precision;

	public PeriodSpecification(TextRange range) : base(range) { }

	internal PeriodSpecificationTime GetTimeKind()
	{
		return _timeKind;
	}

	internal void SetTimeKind(PeriodSpecificationTime value)
	{
		_timeKind = value;
	}

	internal PeriodSpecificationType GetPeriodKind()
	{
		return _periodKind;
	}

	internal void SetPeriodKind(PeriodSpecificationType value)
	{
		_periodKind = value;
	}

	[Child]
	internal DbExpression StartTime
	{
		get { return _startTime; }
		set
		{
			_startTime = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DbExpression EndTime
	{
		get { return _endTime; }
		set
		{
			_endTime = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DbExpression Offset
	{
		get { return _offset; }
		set
		{
			_offset = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DbExpression Interval
	{
		get { return _interval; }
		set
		{
			_interval = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DbExpression Precision
	{
		get { return _precision; }
		set
		{
			_precision = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322515461);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Children are visited in declaration order. Any expression that was never set is skipped.
		if (StartTime != null) { visitor.Visit(StartTime); }
		if (EndTime != null) { visitor.Visit(EndTime); }
		if (Offset != null) { visitor.Visit(Offset); }
		if (Interval != null) { visitor.Visit(Interval); }
		if (Precision != null) { visitor.Visit(Precision); }
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
