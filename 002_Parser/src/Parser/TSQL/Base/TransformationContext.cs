/*
 * Carries state that transformation passes collect and read back: extra variable names, text
 * ranges of sequence uses, statements to append afterwards, and temp tables with where they occur.
 * The copy constructor hands every collection over by reference, so a context made with a `with`
 * expression adds to the same sets and list as its source unless an init accessor replaces one.
 * Because records compare fields, two contexts are equal only when they hold the same collection
 * instances.
 */
using Meta;
using Parser.Base;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.Base;

public record TransformationContext
{
	private readonly HashSet<string> AdditionalVarsInternal = [];
	private readonly HashSet<TextRange> SequenceRangesInternal = [];
	private readonly HashSet<TextRange> SequenceSelectCountRangesInternal = [];
	private readonly List<Statement> AfterStatementsInternal = [];
	private readonly HashSet<(FullyQualifiedName Name, TextRange Range)> NonDistributedTempTablesInternal = [];

	// to shared with modified child (not final)
	protected TransformationContext(TransformationContext original) {
		AdditionalVarsInternal = original.AdditionalVarsInternal;
		SequenceRangesInternal = original.SequenceRangesInternal;
		SequenceSelectCountRangesInternal = original.SequenceSelectCountRangesInternal;
		AfterStatementsInternal = original.AfterStatementsInternal;
		NonDistributedTempTablesInternal = original.NonDistributedTempTablesInternal;
	}

	public TransformationContext() { }
	public HashSet<string> AdditionalVars
	{
		get => AdditionalVarsInternal;
		init => AdditionalVarsInternal = value;
	}

	public HashSet<TextRange> SequenceRanges
	{
		get => SequenceRangesInternal;
		init => SequenceRangesInternal = value;
	}

	public HashSet<TextRange> SequenceSelectCountRanges
	{
		get => SequenceSelectCountRangesInternal;
		init => SequenceSelectCountRangesInternal = value;
	}

	public List<Statement> AfterStatements
	{
		get => AfterStatementsInternal;
		init => AfterStatementsInternal = value;
	}
	public HashSet<(FullyQualifiedName Name, TextRange Range)> NonDistributedTempTables
	{
		get => NonDistributedTempTablesInternal;
		init => NonDistributedTempTablesInternal = value;
	}

	/// <summary>
	/// A new set is built on every access, so adding to it does not change the context. The same
	/// name seen at two ranges appears once.
	/// </summary>
	public HashSet<FullyQualifiedName> NonDistributedTempTableNames => NonDistributedTempTables
		.Select(a => a.Name)
		.ToHashSet();
}
