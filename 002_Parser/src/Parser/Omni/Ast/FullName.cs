/*
 * Represents a qualified object name of up to four parts: Obj is required, and Parent, Parent2 and
 * Parent3 are successively outer qualifiers. Every identifier passed to an init accessor gets this
 * node as its parent, and AcceptChildren hands them to a visitor outermost first. The text form
 * comes from a FullyQualifiedName that is built on first use and then cached. The Build helpers
 * make names without a source range from strings or an identifier. Binding state lives in Info,
 * which AssignInfo sets once and links back to this node.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

namespace Parser.Omni.Ast;

public class FullName : Expression, IFullName, INameNode {

	public FullName(TextRange textRange) : base(textRange) { }

	[Child]
	public Identifier? Parent3 {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// The database name.
	/// </summary>
	[Child]
	public Identifier? Parent2 {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	///     The schema or other owning object name.
	/// </summary>
	[Child]
	public Identifier? Parent {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	///     The object name.
	/// </summary>
	[Child]
	public required Identifier Obj {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// A null input gives a null result, which the attribute states to the compiler. Otherwise only
	/// Parent and Obj are carried over, so Parent2 and Parent3 are dropped.
	/// </summary>
	[return: NotNullIfNotNull(nameof(item))]
	public static implicit operator Meta.ObjectName?(FullName? item) {
		if (item is null) {
			return null;
		}

		return new Meta.ObjectName(item.Parent?.Name ?? string.Empty, item.ObjectName);
	}

	Meta.FullyQualifiedName? _fqn;
	/// <summary>
	/// Built on first read and then cached, which is consistent because the name parts cannot be
	/// replaced after construction. For Build("db", "dbo", "t") the parts passed are null, db, dbo
	/// and t.
	/// </summary>
	public Meta.FullyQualifiedName FullName2 => _fqn ??= new(Parent3?.Name, Parent2?.Name, Parent?.Name, Obj.Name);

	public IIdentifier GetDatabase() {
		return this.Parent2;
	}

	public IIdentifier GetSchema() {
		return this.Parent;
	}

	public IIdentifier GetObject() {
		return this.Obj;
	}

	public ContextInfo? Info {
		get;
		set;
	}

	public bool HasParent => this.Parent != null;
	internal bool HasDatabase() => this.Parent2 != null;

	public bool IsResolved => this.Info != null && this.Info.ResolvedAs != ResolvedKind.Unresolved;

	public bool IsStar => this.Obj.Name == "$__qForeachObj__$";

	/// <summary>
	/// Matches only an unqualified name: Build("t").Is("t") is true, but Build("dbo", "t").Is("t")
	/// is false.
	/// </summary>
	public bool Is(string nameIn) {
		return !HasParent && Obj.Is(nameIn);
	}

	public bool Is(string parentIn, string nameIn) {
		return HasParent && Parent!.Is(parentIn) && Obj.Is(nameIn);
	}

	/// <summary>
	/// Throws if Info is already set, so each name binds once. The info's NameNode is filled only
	/// when it is empty, which keeps any earlier back-link.
	/// </summary>
	public void AssignInfo(ContextInfo info) {
		if (Info != null) {
			throw new Exception("Info is already assigned");
		}

		Info = info;
		if (info.NameNode == null) {
			info.AssignNameNode(this);
		}
	}

	public override string ToString() {
		var info = this.Info is null ? string.Empty : $" - '{this.Info}'";
		return $"({this.FullName2}{info}";
	}

	/// <summary>
	/// The fully qualified name as text.
	/// </summary>
	public string AsString => $"{this.FullName2}";

	/// <summary>
	/// The name of the object occupying this node instance.
	/// </summary>
	public string ObjectName => this.Obj.Name;

	public static FullName Build(string name) {
		return new FullName(TextRange.Empty) { Obj = Identifier.Build(name) };
	}

	public static FullName Build(string? parent, string name) {
		return new FullName(TextRange.Empty)
			{ Obj = Identifier.Build(name), Parent = parent is null ? null : Identifier.Build(parent) };
	}

	public static FullName Build(string? parent2, string? parent, string name) {
		return new FullName(TextRange.Empty) {
			Obj = Identifier.Build(name),
			Parent = parent is null ? null : Identifier.Build(parent),
			Parent2 = parent2 is null ? null : Identifier.Build(parent2)
		};
	}

	/// <summary>
	/// Info is copied in the initializer rather than through AssignInfo, so no NameNode back-link
	/// is made here.
	/// </summary>
	public static FullName Build(Identifier obj) {
		return new FullName(TextRange.Empty) {
			Obj = obj,
			Info = obj.Info
		};
	}
	
	public override string NodeName => nameof(FullName);
	
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.Parent3 != null) visitor.Visit(this.Parent3);
		if (this.Parent2 != null) visitor.Visit(this.Parent2);
		if (this.Parent != null) visitor.Visit(this.Parent);
		if (this.Obj != null) visitor.Visit(this.Obj);
		base.AcceptChildren(ref visitor);
	}
}
