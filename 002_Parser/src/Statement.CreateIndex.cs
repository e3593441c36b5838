/*
 * Models a Db2 CREATE INDEX statement: the name, table, indexed items and options are child nodes
 * visited in that order, while the index type is plain state set through SetIndexType.
 * ToCreateIndex combines that state with the children into the dialect-neutral CreateIndex model,
 * so the type and both name nodes must be set first.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;

internal sealed class CreateIndexStatement : Parser.Db2.Ast.Statement
{
	private IndexType _type;

	public CreateIndexStatement(TextRange range) : base(range)
	{
	}

	/// <summary>
	/// Assigning a node also points its parent link at this statement; a null value is stored
	/// without linking.
	/// </summary>
	[Child]
	internal QualifiedName2 IndexNameNode
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QualifiedName2 TableNode
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// The list is created on first read with this node as owner, so callers can add items without
	/// a null check.
	/// </summary>
	[Child]
	internal OwnedList<IndexItem> IndexItems
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => field ??= new(this);
	}

	[Child]
	internal OwnedList<IndexOptions> ExtraItems
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => field ??= new(this);
	}

#pragma warning disable SPSCLIENT001 // NodeName has specialized strings per node/feature, so ignore this rule for the entire class
	public override string NodeName => "CreateIndex";
#pragma warning restore SPSCLIENT001

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (IndexNameNode is not null) visitor.Visit(IndexNameNode);
		if (TableNode is not null) visitor.Visit(TableNode);
		if (IndexItems is not null)
		{
			foreach (var node in IndexItems)
			{
				if (node is not null)
				{
					visitor.Visit(node);
				}
			}
		}
		if (ExtraItems is not null)
		{
			foreach (var node in ExtraItems)
			{
				if (node is not null)
				{
					visitor.Visit(node);
				}
			}
		}
		base.AcceptChildren(ref visitor);
	}

	// Data analysis/conversion methods for Omni AST conversion
	internal IndexType GetIndexType()
		=>_type;

	internal void SetIndexType(IndexType type)
		=> _type = type;

	/// <summary>
	/// Items whose type is not Expression are skipped, so three items with one non-expression give
	/// two columns in their original order. Any index type other than Standard or Unique throws.
	/// </summary>
	internal Parser.Omni.Ast.CreateIndex ToCreateIndex()
	{
		var index = new Parser.Omni.Ast.CreateIndex(this.TextRange)
		{
			Name = this.IndexNameNode.Object.ToOmniIdentifier(),
			Type = this.GetIndexType() switch 
			{ 
				IndexType.Standard => Parser.Omni.IndexType.Standard, 
				IndexType.Unique => Parser.Omni.IndexType.Unique, 
				_ => throw new ArgumentOutOfRangeException($"Unable to convert Db2 index type {this.GetIndexType()}") 
			},
			OnTable = this.TableNode.ToOmniFullName(),
			OnColumns = [.. this.IndexItems.Where(item => item.GetItemType() == IndexItemType.Expression).Select(item => item.ToOmniDescendable())],
		};
		return index;
	}
}
