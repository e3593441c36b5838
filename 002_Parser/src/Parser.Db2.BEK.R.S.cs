/*
 * Represents a grant statement in the shared statement hierarchy. Two scalar settings, the
 * privileges type and the with-grant-option flag, sit beside four children. Securable and Grantee
 * are single nodes that this statement adopts on assignment, while Permissions and Grantees are
 * lists created on first read with this statement as owner. AcceptChildren visits Securable, then
 * Grantee, every permission, every grantee, and then the base statement's children.
 */
using Parser.Base;
using Parser.Db2.Ast;
using Parser.Omni.Ast;
using Parser.Omni;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

#pragma warning disable CS8618,CS9264

#nullable enable
#pragma warning restore CS8618,CS9264

internal sealed class GrantStatement3 : Parser.TSQL.Base.Ast.Statement{
	private Parser.TSQL.Base.PrivilegesType privilegesType;
	private bool withGrantOption;
	private OwnedList<PermissionNode> privileges;
	private OwnedList<FullyQualifiedNameNode> users;
	private SimpleName function;
	private FullyQualifiedNameNode table;
	public GrantStatement3(TextRange location) : base(location){
	}

	internal Parser.TSQL.Base.PrivilegesType GetPrivilegesType() {
		return privilegesType;
	}

	internal void SetPrivilegesType(Parser.TSQL.Base.PrivilegesType privilegesType) {
		this.privilegesType = privilegesType;
	}

	internal bool GetWithGrantOption() {
		return withGrantOption;
	}

	internal void SetWithGrantOption(bool withGrantOption) {
		this.withGrantOption = withGrantOption;
	}

	[Child]
	internal SimpleName Securable {
		get {
			// Securable reads and writes the field named function, and Grantee the field named
			// table.
			return function;
		}
		set {
			function = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal FullyQualifiedNameNode Grantee {
		get {
			return table;
		}
		set {
			table = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<PermissionNode> Permissions {
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
		get {
			// Created only when first read, so a statement with no permissions holds no list until
			// then; the getter never returns null.
			return privileges ?? (privileges = new OwnedList<PermissionNode>(this));
		}
	}

	[Child]
	internal OwnedList<FullyQualifiedNameNode> Grantees {
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
		get {
			return users ?? (users = new OwnedList<FullyQualifiedNameNode>(this));
		}
	}

	public override string NodeName {
		get {
			return StringResolver.GetString(-322542055);
		}
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (Securable != null) {
			visitor.Visit(Securable);
		}

		if (Grantee != null) {
			visitor.Visit(Grantee);
		}

		// Both list checks always pass because the getters create the lists; null entries are
		// skipped and items are visited in list order.
		if (Permissions != null) {
			foreach (var item in Permissions) {
				if (item != null) {
					visitor.Visit(item);
				}
			}
		}

		if (Grantees != null) {
			foreach (var item in Grantees) {
				if (item != null) {
					visitor.Visit(item);
				}
			}
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
