/*
 * Defines parse-tree nodes that own their children. Assigning a child property, or adding to a
 * list that is created on first read, ties the child to its node, and AcceptChildren passes each
 * non-null child to a visitor before calling the base class. TestParameterBuilder3 takes a
 * procedure or function statement and turns each declared parameter into a TestParameter with a
 * coarse column type and a precision. It then searches the statement for a ternary or binary
 * expression that compares the parameter with a name bound to a table or column. That name
 * supplies the referenced table and column. A ternary whose other two branches are both such names
 * also supplies a Between range.
 */
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;
using Util.Extensions;
using ColumnType = Meta.ColumnType;

/// <summary>
/// Holds an identifier, a data type and a list of ColumnDefinition3 children. Visitors see First,
/// then Second, then each item.
/// </summary>
internal sealed class ChildListNode4 : AstNode
{
	/// <summary>
	/// Stays null until Items is first read, so a node that is never asked for its items holds no
	/// list.
	/// </summary>
	private OwnedList<ColumnDefinition3> items;
	private IdentifierNode first;
	private DataTypeNode2 second;

	public ChildListNode4( TextRange textRange )
		:
		base( textRange )
	{
	}

	[Child]
	internal IdentifierNode First
	{
		get { return first; }
		set
		{
			first = value;
			// The null check lets a caller clear the slot with null. A non-null child is given
			// this node as its parent.
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal DataTypeNode2 Second
	{
		get { return second; }
		set
		{
			second = value;
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal OwnedList<ColumnDefinition3> Items
	{
		// Never returns null, because the first read creates a list owned by this node. As a
		// result the null check in AcceptChildren always passes, and visiting the node creates the
		// list if it did not exist yet.
		[System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining )]
		get { return items ?? ( items = new OwnedList<ColumnDefinition3>( this ) ); }
	}

	public override string NodeName => StringResolver.GetString( -322619715 );

	/// <inheritdoc />
	public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
	{
		if ( First is not null )
		{
			visitor.Visit( First );
		}

		if ( Second is not null )
		{
			visitor.Visit( Second );
		}

		if ( Items is not null )
		{
			foreach ( ColumnDefinition3 child in Items )
			{
				if ( child is not null )
				{
					visitor.Visit( child );
				}
			}
		}

		// This node's own children are visited before whatever the base class visits.
		base.AcceptChildren( ref visitor );
	}
}

/// <summary>
/// Adds only its own NodeName to NamedNode. The name and range go straight to the base constructor.
/// </summary>
internal sealed class NamedNode3 : NamedNode
{
	internal NamedNode3( string name, TextRange textRange )
		:
		base( name, textRange )
	{
	}

	public override string NodeName => StringResolver.GetString( -322513278 );
}

internal static class TestParameterBuilder3
{
	/// <summary>
	/// Returns null for a null statement, for a statement that is neither a procedure nor a
	/// function, and for one with no parameters. Otherwise it returns one TestParameter per
	/// parameter in declaration order, and ReturnsCursor is always false.
	/// </summary>
	internal static TestRunContext BuildRunContext( Parser.TSQL.Base.Ast.Statement statement )
	{
		if ( statement is null )
		{
			return null;
		}

		OwnedList<OptionFlagsNode> parameters = GetParameters( statement );
		if ( parameters is null || parameters.Count == 0 )
		{
			return null;
		}

		List<TestParameter> list = new List<TestParameter>();
		foreach ( OptionFlagsNode parameter in parameters )
		{
			// Source supplies the declared type and Target supplies the name.
			var data = parameter.Source;
			// Precision comes from the type's first child when that child reads as a decimal,
			// truncated toward zero, so 10 gives 10. Without such a child Precision is null. A
			// decimal outside int range makes the cast throw OverflowException.
			TestParameter entry = new TestParameter
			{
				Name = parameter.Target.Name,
				Type = GetColumnType( data.GetDataType() ),
				Precision = data.FirstChild?.AsDecimal() is decimal data2 ? ( int ) data2 : null
			};

			// Adds the reference fields after the basic ones. When no matching comparison is
			// found, the entry keeps only its name, type and precision.
			extracted( statement, parameter, entry );
			list.Add( entry );
		}

		return new TestRunContext
		{ Parameters = list.ToArray(), ReturnsCursor = false };
	}

	/// <summary>
	/// Copies the operator type and the Start/End range from the matched reference data. It then
	/// takes the table and column names from the context that contains the name's resolved
	/// reference.
	/// </summary>
	private static void extracted( Parser.TSQL.Base.Ast.Statement statement, OptionFlagsNode parameter, TestParameter entry )
	{
		ReferenceData referenceData = FindReferenceData( statement, parameter );
		// Stops when no expression compares the parameter with a table-bound name, or when the
		// found data's Name is not an INameNode.
		if ( referenceData?.Name is not INameNode node )
		{
			return;
		}

		// This is the parent of the resolved reference. It is a Table when the name resolved to
		// something directly inside a table, and a TableColumn when it resolved to something under
		// a column.
		ContextInfo info = node.Info?.EndReference?.Parent;
		if ( info is null )
		{
			return;
		}

		// These are set before the switch, so all three are filled even when the context type
		// matches neither case and the table and column names stay unset.
		entry.OperatorType = referenceData.Type;
		entry.StartColumn = referenceData.Start;
		entry.EndColumn = referenceData.End;

		switch ( info.Type )
		{
			case ContextType.Table:
				// The column name comes from the resolved reference's own name when there is one.
				// Failing that, it is the object identifier's full name if the written name has a
				// schema, and otherwise the full name as written.
				entry.RefColumnName = ( node is FullyQualifiedNameNode name ? ( name.Info?.EndReference?.Name ?? ( name.HasSchema() ? name.ObjectIdentifier.FullName2 : node.FullName2 ) ) : node.FullName2 );
				entry.RefTableName = info.Name;
				break;
			// Applies only when the column's own parent is a table. The column context then names
			// the column, and its parent names the table.
			case ContextType.TableColumn when info.EndReference?.Parent?.Type == ContextType.Table:
				entry.RefColumnName = info.Name;
				entry.RefTableName = info.EndReference?.Parent.Name;
				break;
		}
	}

	/// <summary>
	/// Any other kind of statement gives null, which BuildRunContext treats the same as an empty
	/// parameter list.
	/// </summary>
	private static OwnedList<OptionFlagsNode> GetParameters( Parser.TSQL.Base.Ast.Statement statement )
	{
		switch ( statement )
		{
			case CreateProcedureStatement procedure:
				return procedure.ProcedureParameters;
			case CreateFunctionStatement function:
				return function.Parameters;
			default:
				return null;
		}
	}

	private static ReferenceData FindReferenceData( Parser.TSQL.Base.Ast.Statement statement, OptionFlagsNode parameter )
	{
		string parameterName = parameter.Target.Name;
		// A ternary match wins over a binary one. Within each search, the first expression that
		// yields data wins, in the order the recursive enumeration returns them.
		return FindInTernary( statement, parameterName ) ?? FindInBinary( statement, parameterName );
	}

	private static ReferenceData FindInBinary( Parser.TSQL.Base.Ast.Statement statement, string parameterName )
	{
		// Only expressions where one side, once unwrapped, is a name equal to the parameter are
		// tried. If the other side is not table-bound, CreateReferenceData returns null and the
		// loop moves on to the next expression.
		foreach ( BinaryExpression2 expression in statement.GetAllChildrenRecursivelyOfType<BinaryExpression2>().Where( a => ColumnReferenceMatchesParameter( a.Left, parameterName ) || ColumnReferenceMatchesParameter( a.Right, parameterName ) ) )
		{
			ReferenceData data = CreateReferenceData( expression, parameterName );
			if ( data is not null )
			{
				return data;
			}
		}

		return null;
	}

	private static ReferenceData FindInTernary( Parser.TSQL.Base.Ast.Statement statement, string parameterName )
	{
		// Ternaries qualify when any of Then, Condition or Else is the parameter. The first one
		// that yields data ends the search.
		foreach ( TernaryExpression ternary in statement.GetAllChildrenRecursivelyOfType<TernaryExpression>().Where( b => TernaryMatchesParameter( b, parameterName ) ) )
		{
			ReferenceData data = CreateReferenceData( ternary, parameterName );
			if ( data is not null )
			{
				return data;
			}
		}

		return null;
	}

	private static ReferenceData CreateReferenceData( BinaryExpression2 expression, string parameterName )
	{
		// Takes the side that is not the parameter. In p = t.Id with p as the parameter, Left
		// matches, so Right (t.Id) is used. When Left does not match, Left is used whatever Right
		// holds.
		FullyQualifiedNameNode contextNode = !ColumnReferenceMatchesParameter( expression.Left, parameterName ) ? expression.Left as FullyQualifiedNameNode : expression.Right as FullyQualifiedNameNode;
		if ( contextNode is null || !ReferenceIsTable( contextNode ) )
		{
			return null;
		}

		// The three trailing arguments are null. Only the Between path in the ternary overload
		// sets Type, Start and End explicitly.
		return new ReferenceData( contextNode, null, null, null );
	}

	private static ReferenceData CreateReferenceData( TernaryExpression ternary, string parameterName )
	{
		// The context name comes from the first of Then, Condition and Else that is not the
		// parameter.
		FullyQualifiedNameNode contextNode = GetTernaryColumnReference( ternary, parameterName );
		if ( contextNode is null || !ReferenceIsTable( contextNode ) )
		{
			return null;
		}

		ReferenceData data = new ReferenceData( contextNode, null, null, null );
		// A range needs both Then and Else to unwrap to table-bound names. If Then is t.Low and
		// Else is t.High, the result is Between with Start t.Low and End t.High. If either one is
		// a literal, the plain reference is returned.
		FullyQualifiedNameNode node = SqlExpression.UnwrapJoinOperands( ternary.ThenBranch ) as FullyQualifiedNameNode;
		FullyQualifiedNameNode node2 = SqlExpression.UnwrapJoinOperands( ternary.ElseBranch ) as FullyQualifiedNameNode;
		Meta.FullyQualifiedName start = ReferenceIsTable( node ) ? node?.FullName2 : null;
		Meta.FullyQualifiedName end = ReferenceIsTable( node2 ) ? node2?.FullName2 : null;
		if ( start is not null && end is not null )
		{
			ReferenceData referenceData = data with { Type = ParameterOperatorType.Between, Start = start, End = end };
			return referenceData;
		}

		return data;
	}

	private static bool ReferenceIsTable( FullyQualifiedNameNode contextNode )
	{
		// True when the name resolves to a table or column, or to something whose parent is a
		// table or column. A null node or missing binding info gives false instead of throwing.
		return contextNode?.Info?.EndReference?.Type is ContextType.Table or ContextType.TableColumn || contextNode?.Info?.EndReference?.Parent?.Type is ContextType.Table or ContextType.TableColumn;
	}

	private static bool ColumnReferenceMatchesParameter( SqlExpression columnReference, string parameterName )
	{
		// Join operands are unwrapped first, so a wrapped parameter name still matches. The parser
		// reads a variable as a SimpleName. Anything that is not a name after unwrapping never matches.
		return SqlExpression.UnwrapJoinOperands( columnReference ) switch
		{
			FullyQualifiedNameNode node => node.GetObjectName4().EqualsSimple( parameterName ),
			SimpleName variable => variable.Name.EqualsSimple( parameterName ),
			_ => false,
		};
	}

	private static bool TernaryMatchesParameter( TernaryExpression ternary, string parameterName )
	{
		return ColumnReferenceMatchesParameter( ternary.ThenBranch, parameterName ) || ColumnReferenceMatchesParameter( ternary.Condition, parameterName ) || ColumnReferenceMatchesParameter( ternary.ElseBranch, parameterName );
	}

	private static FullyQualifiedNameNode GetTernaryColumnReference( TernaryExpression ternary, string parameterName )
	{
		// Slots are checked in the order Then, Condition, Else, and the first slot that is not the
		// parameter decides the result. It is returned unwrapped if it is a name, and as null if
		// it is not, without looking at later slots. The result is also null when all three slots
		// are the parameter.
		if ( !ColumnReferenceMatchesParameter( ternary.ThenBranch, parameterName ) )
		{
			return SqlExpression.UnwrapJoinOperands( ternary.ThenBranch ) as FullyQualifiedNameNode;
		}

		if ( !ColumnReferenceMatchesParameter( ternary.Condition, parameterName ) )
		{
			return SqlExpression.UnwrapJoinOperands( ternary.Condition ) as FullyQualifiedNameNode;
		}

		if ( !ColumnReferenceMatchesParameter( ternary.ElseBranch, parameterName ) )
		{
			return SqlExpression.UnwrapJoinOperands( ternary.ElseBranch ) as FullyQualifiedNameNode;
		}

		return null;
	}

	/// <summary>
	/// Maps SQL types to coarse test types. For example, Decimal gives Number, Time gives DateTime,
	/// Binary gives Bit and UniqueIdentifier gives String. Any type not listed gives null, which
	/// leaves the parameter's Type unset.
	/// </summary>
	private static ColumnType? GetColumnType( DataType dataType )
	{
		return dataType switch
		{
			DataType.BigInt
				or DataType.Decimal
				or DataType.Int
				or DataType.Money
				or DataType.SmallInt
				or DataType.SmallMoney
				or DataType.TinyInt => ColumnType.DECIMAL,
			DataType.Date
				or DataType.DateTime
				or DataType.DateTime2
				or DataType.DateTimeOffset
				or DataType.SmallDateTime
				or DataType.Time => ColumnType.DATETIME,
			DataType.Binary
				or DataType.Bit => ColumnType.BIT,
			DataType.Varchar
				or DataType.Text
				or DataType.Char
				or DataType.NChar
				or DataType.NText
				or DataType.NVarchar
				or DataType.NVarcharMax
				or DataType.Xml
				or DataType.SqlVariant
				or DataType.SysName
				or DataType.UniqueIdentifier
				or DataType.VarcharMax
				or DataType.Geometry
				or DataType.Geography => ColumnType.VARCHAR,
			DataType.HierarchyId => ColumnType.HIERARCHYID,
			_ => null
		};
	}
}

/// <summary>
/// Assigns Value to Target. Only those two are children and are visited, Target first.
/// </summary>
internal sealed class AssignmentNode5 : AstNode
{
	/// <summary>
	/// Plain data reached through Get/Set methods. It has no parent link, and visitors never see
	/// it.
	/// </summary>
	private AssignmentOperatorType operatorType;
	private FullyQualifiedNameNode target;
	private SqlExpression value;

	public AssignmentNode5( TextRange textRange )
		:
		base( textRange )
	{
	}

	internal AssignmentOperatorType GetOperatorType()
	{
		return operatorType;
	}

	internal void SetOperatorType( AssignmentOperatorType operatorType )
	{
		this.operatorType = operatorType;
	}

	[Child]
	internal FullyQualifiedNameNode Target
	{
		get { return target; }
		set
		{
			target = value;
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal SqlExpression Value
	{
		get { return value; }
		set
		{
			this.value = value;
			value?.SetParentNode( this );
		}
	}

	public override string NodeName => StringResolver.GetString( -322545655 );

	/// <inheritdoc />
	public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
	{
		if ( Target is not null )
		{
			visitor.Visit( Target );
		}

		if ( Value is not null )
		{
			visitor.Visit( Value );
		}

		base.AcceptChildren( ref visitor );
	}
}

/// <summary>
/// Privilege statement node. The privilege kind and the grant-option flag are plain Get/Set values.
/// The securable, grantor, granted-by name, column permissions and grantees are children.
/// </summary>
internal sealed class PrivilegeStatement3 : Parser.TSQL.Base.Ast.Statement
{
	private PrivilegesType privileges;
	private bool withGrantOption;
	private OwnedList<PermissionNode> columns;
	private OwnedList<FullyQualifiedNameNode> grantees;
	private SecurableClassNode securable;
	private FullyQualifiedNameNode grantor;
	private FullyQualifiedNameNode grantedBy;

	public PrivilegeStatement3( TextRange textRange )
		:
		base( textRange )
	{
	}

	internal PrivilegesType GetPrivileges()
	{
		return privileges;
	}

	internal void SetPrivileges( PrivilegesType privileges )
	{
		this.privileges = privileges;
	}

	internal bool GetWithGrantOption()
	{
		return withGrantOption;
	}

	internal void SetWithGrantOption( bool withGrantOption )
	{
		this.withGrantOption = withGrantOption;
	}

	[Child]
	internal SecurableClassNode Securable
	{
		get { return securable; }
		set
		{
			securable = value;
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal FullyQualifiedNameNode Grantor
	{
		get { return grantor; }
		set
		{
			grantor = value;
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal FullyQualifiedNameNode GrantedBy
	{
		get { return grantedBy; }
		set
		{
			grantedBy = value;
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal OwnedList<PermissionNode> Columns
	{
		// Never null, because the first read creates a list owned by this statement. The same
		// holds for Grantees.
		[System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining )]
		get { return columns ?? ( columns = new OwnedList<PermissionNode>( this ) ); }
	}

	[Child]
	internal OwnedList<FullyQualifiedNameNode> Grantees
	{
		[System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining )]
		get { return grantees ?? ( grantees = new OwnedList<FullyQualifiedNameNode>( this ) ); }
	}

	public override string NodeName => StringResolver.GetString( -322513090 );

	/// <inheritdoc />
	public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
	{
		// Visit order is Securable, Grantor, GrantedBy, then each Columns item, then each grantee.
		// Visitors that depend on order observe this sequence.
		if ( Securable is not null )
		{
			visitor.Visit( Securable );
		}

		if ( Grantor is not null )
		{
			visitor.Visit( Grantor );
		}

		if ( GrantedBy is not null )
		{
			visitor.Visit( GrantedBy );
		}

		if ( Columns is not null )
		{
			foreach ( PermissionNode child in Columns )
			{
				if ( child is not null )
				{
					visitor.Visit( child );
				}
			}
		}

		if ( Grantees is not null )
		{
			foreach ( FullyQualifiedNameNode child2 in Grantees )
			{
				if ( child2 is not null )
				{
					visitor.Visit( child2 );
				}
			}
		}

		base.AcceptChildren( ref visitor );
	}
}

/// <summary>
/// Holds a comment type as plain data plus two children, a name and a quoted literal. Text2 is
/// visited before Target.
/// </summary>
internal sealed class CommentStatement2 : Parser.TSQL.Base.Ast.Statement
{
	private Parser.Omni.CommentType commentType;
	private FullyQualifiedNameNode text;
	private QuotedStringLiteral target;

	public CommentStatement2( TextRange textRange )
		:
		base( textRange )
	{
	}

	internal Parser.Omni.CommentType GetCommentType()
	{
		return commentType;
	}

	internal void SetCommentType( Parser.Omni.CommentType commentType )
	{
		this.commentType = commentType;
	}

	[Child]
	internal FullyQualifiedNameNode Text2
	{
		get { return text; }
		set
		{
			text = value;
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal QuotedStringLiteral Target
	{
		get { return target; }
		set
		{
			target = value;
			value?.SetParentNode( this );
		}
	}

	public override string NodeName => StringResolver.GetString( -322512348 );

	/// <inheritdoc />
	public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
	{
		if ( Text2 is not null )
		{
			visitor.Visit( Text2 );
		}

		if ( Target is not null )
		{
			visitor.Visit( Target );
		}

		base.AcceptChildren( ref visitor );
	}
}

/// <summary>
/// Searched CASE node that converts to and from the Omni SearchedCaseExpression. Conditions and
/// Results are parallel lists copied in order, so the pair at index i in the Omni form stays at
/// index i here.
/// </summary>
internal sealed class SearchedCaseNode : ExpressionBase
{
	private OwnedList<Parser.Db2.Ast.Expression> conditions;
	private OwnedList<Parser.Db2.Ast.Expression> results;
	private Parser.Db2.Ast.Expression elseResult;

	/// <summary>
	/// Each Omni expression is converted as it is added. ElseResult goes through its setter, so it
	/// is parented to this node.
	/// </summary>
	internal SearchedCaseNode( Parser.Omni.Ast.SearchedCaseExpression omni )
		:
		this( omni.TextRange )
	{
		Conditions.AddRange( omni.Expressions.Select( a => Parser.Db2.Ast.Expression.FromOmniExpression( a ) ) );
		Results.AddRange( omni.Results.Select( a => Parser.Db2.Ast.Expression.FromOmniExpression( a ) ) );
		ElseResult = Parser.Db2.Ast.Expression.FromOmniExpression( omni.ElseResult );
	}

	public SearchedCaseNode( TextRange textRange )
		:
		base( textRange )
	{
	}

	internal Parser.Omni.Ast.SearchedCaseExpression BuildOmniSearchedCase()
	{
		// Builds a new Omni expression on every call, converting the children back in list order.
		// Nothing is cached, so later edits to the lists appear in the next result.
		return new Parser.Omni.Ast.SearchedCaseExpression( TextRange )
		{
			Expressions = Conditions.Select( a => a.AsOmniExpression() ).ToArray(),
			Results = Results.Select( a => a.AsOmniExpression() ).ToArray(),
			ElseResult = ElseResult?.AsOmniExpression()
		};
	}

	public override Parser.Omni.Ast.Expression AsOmniExpression()
	{
		return BuildOmniSearchedCase();
	}

	[Child]
	internal Parser.Db2.Ast.Expression ElseResult
	{
		get { return elseResult; }
		set
		{
			elseResult = value;
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal OwnedList<Parser.Db2.Ast.Expression> Conditions
	{
		[System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining )]
		get { return conditions ?? ( conditions = new OwnedList<Parser.Db2.Ast.Expression>( this ) ); }
	}

	[Child]
	internal OwnedList<Parser.Db2.Ast.Expression> Results
	{
		[System.Runtime.CompilerServices.MethodImpl( System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining )]
		get { return results ?? ( results = new OwnedList<Parser.Db2.Ast.Expression>( this ) ); }
	}

	public override string NodeName => StringResolver.GetString( -322515004 );

	/// <inheritdoc />
	public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
	{
		// Visits ElseResult first, then all conditions, then all results. This is not the
		// WHEN/THEN/ELSE order of the source text.
		if ( ElseResult is not null )
		{
			visitor.Visit( ElseResult );
		}

		if ( Conditions is not null )
		{
			foreach ( Parser.Db2.Ast.Expression child in Conditions )
			{
				if ( child is not null )
				{
					visitor.Visit( child );
				}
			}
		}

		if ( Results is not null )
		{
			foreach ( Parser.Db2.Ast.Expression child2 in Results )
			{
				if ( child2 is not null )
				{
					visitor.Visit( child2 );
				}
			}
		}

		base.AcceptChildren( ref visitor );
	}
}

/// <summary>
/// Pairs a simple name with an expression. Visitors see Left before Right.
/// </summary>
internal sealed class PairNode8 : AstNode
{
	private SimpleName left;
	private SqlExpression right;

	public PairNode8( TextRange textRange )
		:
		base( textRange )
	{
	}

	[Child]
	internal SimpleName Left
	{
		get { return left; }
		set
		{
			left = value;
			value?.SetParentNode( this );
		}
	}

	[Child]
	internal SqlExpression Right
	{
		get { return right; }
		set
		{
			right = value;
			value?.SetParentNode( this );
		}
	}

	public override string NodeName => StringResolver.GetString( -322550508 );

	/// <inheritdoc />
	public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
	{
		if ( Left is not null )
		{
			visitor.Visit( Left );
		}

		if ( Right is not null )
		{
			visitor.Visit( Right );
		}

		base.AcceptChildren( ref visitor );
	}
}
