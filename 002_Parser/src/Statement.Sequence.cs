/*
 * Holds a parsed Db2 CREATE SEQUENCE statement and converts it into the cross-dialect Omni
 * CreateSequence node. The parser fills Name, DataType and the Options list. BuildCreateSequence
 * then reads Name and each option's type tag, and visitors walk the same children through
 * AcceptChildren. Every child assigned here is linked back to the statement through SetParentNode.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
using Omni = Parser.Omni;

internal sealed class CreateSequenceStatement : Parser.Db2.Ast.Statement
{
	private OwnedList<SequenceOptions3> _options;
	private IdentifierExpression _name;
	private DataTypeNode _dataType;

	public CreateSequenceStatement(TextRange textRange) : base(textRange)
	{
	}

	/// <summary>
	/// Requires Name to be set, because it is dereferenced without a check. Each option becomes one
	/// Omni option, and its expression comes from a different slot for each kind: Option1 for
	/// StartWith through Option5 for Cache. A missing slot gives a null expression, not an error.
	/// Kinds not listed map to null and the Where filter drops them, so StartWith, Cycle and one
	/// unlisted kind give a two-element array. DataType is not copied into the result.
	/// </summary>
	internal Omni.Ast.CreateSequence BuildCreateSequence()
	{
		return new(TextRange)
		{
			Name = new Omni.Ast.FullName(Name.TextRange) { Obj = Name.ToOmniIdentifier() },
			Options = Options.Select(o => o.GetOptionType() switch
			{
				SequenceOptionType.StartWith => new Omni.Ast.CreateSequenceOptions(o.TextRange)
				{
					Type   = Omni.CreateSequenceType.Start,
					Start  = o.Option1?.AsOmniExpression()
				},
				SequenceOptionType.IncrementBy => new Omni.Ast.CreateSequenceOptions(o.TextRange)
				{
					Type      = Omni.CreateSequenceType.Increment,
					Increment = o.Option2?.AsOmniExpression()
				},
				SequenceOptionType.MinValue => new Omni.Ast.CreateSequenceOptions(o.TextRange)
				{
					Type             = Omni.CreateSequenceType.Minvalue,
					SequenceMinvalue = o.Option3?.AsOmniExpression()
				},
				SequenceOptionType.MaxValue => new Omni.Ast.CreateSequenceOptions(o.TextRange)
				{
					Type             = Omni.CreateSequenceType.Maxvalue,
					SequenceMaxvalue = o.Option4?.AsOmniExpression()
				},
				SequenceOptionType.Cache => new Omni.Ast.CreateSequenceOptions(o.TextRange)
				{
					Type  = Omni.CreateSequenceType.Cache,
					Cache = o.Option5?.AsOmniExpression()
				},
				SequenceOptionType.NoCache      => new Omni.Ast.CreateSequenceOptions(o.TextRange) { Type = Omni.CreateSequenceType.NoCache },
				SequenceOptionType.Cycle        => new Omni.Ast.CreateSequenceOptions(o.TextRange) { Type = Omni.CreateSequenceType.Cycle },
				SequenceOptionType.NoCycle      => new Omni.Ast.CreateSequenceOptions(o.TextRange) { Type = Omni.CreateSequenceType.NoCycle },
				SequenceOptionType.NoMaxValue   => new Omni.Ast.CreateSequenceOptions(o.TextRange) { Type = Omni.CreateSequenceType.NoMaxvalue },
				SequenceOptionType.NoMinValue   => new Omni.Ast.CreateSequenceOptions(o.TextRange) { Type = Omni.CreateSequenceType.NoMinvalue },
				_ => null,
			}).Where(o => o != null).ToArray()
		};
	}

	[Child]
	internal IdentifierExpression Name
	{
		get => _name;
		set
		{
			_name = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DataTypeNode DataType
	{
		get => _dataType;
		set
		{
			_dataType = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Created on first read and owned by this node, so the getter never returns null and items
	/// added to it belong to this statement.
	/// </summary>
	[Child]
	internal OwnedList<SequenceOptions3> Options
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => _options ??= new OwnedList<SequenceOptions3>(this);
	}

	public override string NodeName => StringResolver.GetString(-322514579);

	/// <summary>
	/// Visits the name, then the data type, then each non-null option in list order, then the base
	/// node's children.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Name != null)
			visitor.Visit(Name);
		if (DataType != null)
			visitor.Visit(DataType);
		if (Options != null)
		{
			foreach (var option in Options)
			{
				if (option != null)
					visitor.Visit(option);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
