/*
 * Represents a GRANT statement: the permissions granted, the principals they go to, the securable
 * and its class, an optional AS name, the privileges kind and the grant-option flag. Node children
 * are init-only and reparented on assignment. Type and WithGrantOption are plain values kept in
 * readonly fields.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Grant : Statement {
	readonly PrivilegesType type;
	readonly bool withGrantOption;

	public Grant(TextRange textRange) : base(textRange) { }

	[Child]
	public SecurableClass? SecurableClass {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public FullName? Securable {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	public FullName? As {
		get;
		init {
			field = value;
			value?.SetParentNode(this);
		}
	}

	public PrivilegesType Type {
		get => this.type;
		init {
			this.type = value;
		}
	}

	public bool WithGrantOption {
		get => this.withGrantOption;
		init {
			this.withGrantOption = value;
		}
	}

	[Child]
	public Permission[]? Permissions {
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
	public FullName[]? ToPrincipals {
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

	public override string NodeName => "GRANT";

	/// <summary>
	/// Visits the securable class, the securable and the AS name before the permissions and
	/// principals arrays. Null entries are skipped, and the two plain values are never visited.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (this.SecurableClass != null) visitor.Visit(this.SecurableClass);
		if (this.Securable != null) visitor.Visit(this.Securable);
		if (this.As != null) visitor.Visit(this.As);
		if (this.Permissions != null) {
			foreach (var item in this.Permissions) {
				if (item is not null) visitor.Visit(item);
			}
		}
		if (this.ToPrincipals != null) {
			foreach (var item in this.ToPrincipals) {
				if (item is not null) visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
