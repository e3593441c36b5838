/*
 * Holds the parts of a DB2 UPDATE as child nodes and converts them to the database-neutral Update.
 * Each child setter stores the node and records this statement as its parent. The two lists are
 * created on first read with this statement as owner. AcceptChildren walks the children in a fixed
 * order, while ToOmniUpdate reads only the table, alias, SET items, WHERE and WITH parts.
 */
using Parser.Base;
using Parser.Omni.Ast;
using System.Linq;
using System.Runtime.CompilerServices;

internal sealed class Db2UpdateStatement : Parser.Db2.Ast.Statement
{
	/// <summary>
	/// Flags set and read only through the Get/Set methods below; neither ToOmniUpdate nor
	/// AcceptChildren reads them.
	/// </summary>
	private bool _hasLimit;
	private bool _hasOutput;
	private bool _hasFrom;

	private OwnedList<SetClauseNode> _setItems;
	private OwnedList<ColumnDefinitionNode8> _trailingItems;

	private WithClauseNode2 _with;
	private TableNameAliasNode _table;
	private FullSelectNode _from;
	private WhereClauseNode _where;
	private IdentifierExpression _output;
	private TransactionIsolationNode _source;

	public Db2UpdateStatement( TextRange sourceRange ) : base( sourceRange )
	{
	}

	/// <summary>
	/// A missing table, WHERE or WITH maps to null. SetItems is always read, so an UPDATE with no
	/// SET items gets an empty Items array, and the empty list is created as a side effect. From,
	/// Output, Source and TrailingItems are not carried into the result.
	/// </summary>
	internal Update ToOmniUpdate()
	{
		var update = new Update( TextRange )
		{
			Table = Table is null ? null : new NameWithDescendants( Table.TextRange )
			{
				Name = Table.TableName.ToOmniFullName()
			},
			AliasTableName = Table?.Alias?.ToOmniIdentifier(),
			SetAssignments = new SetClause( TextRange )
			{
				Items = SetItems.Select(static a => a.ToOmniSetClauseItem()).ToArray()
			},
			Where = Where?.ToOmniWhereClause(),
			With = With?.ToWithClause(),
		};

		return update;
	}

	internal bool GetHasLimit()
	{
		return _hasLimit;
	}

	internal void SetHasLimit( bool val )
	{
		_hasLimit = val;
	}

	internal bool GetHasOutput()
	{
		return _hasOutput;
	}

	internal void SetHasOutput( bool val )
	{
		_hasOutput = val;
	}

	internal bool GetHasFrom()
	{
		return _hasFrom;
	}

	internal void SetHasFrom( bool val )
	{
		_hasFrom = val;
	}

	[Child]
	internal WithClauseNode2 With
	{
		// Every child setter follows this pattern: store the value, then make this statement the
		// parent of a non-null child. Assigning null simply empties the slot.
		get => _with; set
		{
			_with = value;
			value?.SetParentNode( this );
		}
	}
	[Child]
	internal TableNameAliasNode Table
	{
		get => _table; set
		{
			_table = value;
			value?.SetParentNode( this );
		}
	}
	[Child]
	internal FullSelectNode From
	{
		get => _from; set
		{
			_from = value;
			value?.SetParentNode( this );
		}
	}
	[Child]
	internal WhereClauseNode Where
	{
		get => _where; set
		{
			_where = value;
			value?.SetParentNode( this );
		}
	}
	[Child]
	internal IdentifierExpression Output
	{
		get => _output; set
		{
			_output = value;
			value?.SetParentNode( this );
		}
	}
	[Child]
	internal TransactionIsolationNode Source
	{
		get => _source; set
		{
			_source = value;
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal OwnedList<SetClauseNode> SetItems
	{
		// Created on first read with this statement as owner, so the getter never returns null and
		// merely reading it allocates the list.
		[MethodImpl( MethodImplOptions.AggressiveInlining )]
		get => _setItems ??= new OwnedList<SetClauseNode>( this );
	}

	[Child]
	internal OwnedList<ColumnDefinitionNode8> TrailingItems
	{
		[MethodImpl( MethodImplOptions.AggressiveInlining )]
		get => _trailingItems ??= new OwnedList<ColumnDefinitionNode8>( this );
	}

	public override string NodeName => "Start";

	public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
	{
		// Order is WITH, table, FROM, WHERE, output and source, then each non-null SET item and
		// trailing item, and finally the base class's children. SET items are therefore visited
		// after WHERE, not in source order.
		if ( With != null )
			visitor.Visit( With );
		if ( Table != null )
			visitor.Visit( Table );
		if ( From != null )
			visitor.Visit( From );
		if ( Where != null )
			visitor.Visit( Where );
		if ( Output != null )
			visitor.Visit( Output );
		if ( Source != null )
			visitor.Visit( Source );
		if ( SetItems != null )
			foreach ( var item in SetItems )
			{
				if ( item != null )
					visitor.Visit( item );
			}

		if ( TrailingItems != null )
			foreach ( var item in TrailingItems )
			{
				if ( item != null )
					visitor.Visit( item );
			}

		base.AcceptChildren( ref visitor );
	}
}
