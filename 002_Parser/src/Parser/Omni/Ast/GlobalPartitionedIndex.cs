/*
 * Represents the global partitioning clause of an index. It carries hash parts (a partition count
 * or individually listed partitions, plus hash columns) and range parts (range columns and index
 * partitioning clauses). PartitionBy names the scheme in use. All node children are init-only and
 * reparented on assignment.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class GlobalPartitionedIndex : Subclause {
	/// <summary>
	/// Backing field for PartitionBy. It can be readonly because only the init accessor writes it.
	/// </summary>
	readonly PartitionBy type;

	public GlobalPartitionedIndex(TextRange textRange) : base(textRange) { }

	[Child]
	public HashPartitionsByQuantity? HashPartitionsByQuantity {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public IndividualHashPartitions? HashIndividualPartitions {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	public PartitionBy PartitionBy {
		get => this.type;
		init {
			this.type = value;
		}
	}

	[Child]
	public Identifier[]? HashColumns {
		get;
		init {
			field = value;
			if (value is not null) {
				foreach (var item in value) {
					item?.SetParentNode(this);
				}
			}
		}
	}

	[Child]
	public Identifier[]? RangeColumns {
		get;
		init {
			field = value;
			if (value is not null) {
				foreach (var item in value) {
					item?.SetParentNode(this);
				}
			}
		}
	}

	[Child]
	public IndexPartitioningClause[]? RangeIndexPartitioning {
		get;
		init {
			field = value;
			if (value is not null) {
				foreach (var item in value) {
					item?.SetParentNode(this);
				}
			}
		}
	}

	public override string NodeName => "GLOBAL_PARTITIONED_INDEX";

	/// <summary>
	/// Hash parts are visited before range parts, and arrays are visited element by element with
	/// nulls skipped. PartitionBy is never visited.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.HashPartitionsByQuantity != null) visitor.Visit(this.HashPartitionsByQuantity);
		if (this.HashIndividualPartitions != null) visitor.Visit(this.HashIndividualPartitions);
		if (this.HashColumns != null) {
			foreach (var item in this.HashColumns) {
				if (item is not null) visitor.Visit(item);
			}
		}
		if (this.RangeColumns != null) {
			foreach (var item in this.RangeColumns) {
				if (item is not null) visitor.Visit(item);
			}
		}
		if (this.RangeIndexPartitioning != null) {
			foreach (var item in this.RangeIndexPartitioning) {
				if (item is not null) visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
