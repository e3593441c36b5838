/*
 * Pairs a distribution type with a list of column names; only the columns are visited, and the
 * distribution type is plain state.
 */
using Parser.Base;
using Parser.TSQL.Synapse;
using System.Runtime.CompilerServices;

internal sealed class DistributionClause : AstNode
{
	private DistributionType distributionType;

	private OwnedList<SimpleName> columns;

	public DistributionClause(TextRange textRange)
		: base(textRange)
	{
	}

	internal DistributionType GetDistributionType()
	=> distributionType;

	internal void SetDistributionType(DistributionType value)
	=> distributionType = value;

	[Child]
	internal OwnedList<SimpleName> Columns
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			// Created on first read with this node as owner, so the visit's null check always
			// passes and can allocate an empty list.
			return columns ?? (columns = new OwnedList<SimpleName>(this));
		}
	}

	public override string NodeName => StringResolver.GetString(-322488318);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Columns != null)
		{
			foreach (var child in Columns)
			{
				if (child != null)
				{
					visitor.Visit(child);
				}
			}
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
