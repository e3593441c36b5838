/*
 * The option of the privilege node in SqlDom.cs (its Option child); as a DENY / REVOKE
 * statement, ALL or the listed permissions (PrivilegesType, Permissions), the securable (a class
 * name in ObjectName and the object in SecurableClass), the principals and WITH GRANT OPTION.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base;

internal sealed class PrivilegeStatement2 : Statement
{
    private PrivilegesType _privilegesType;
    private OwnedList<PermissionNode> _permissions;
    private SimpleName _objectName;
    private FullyQualifiedNameNode _securableClass;
    private OwnedList<FullyQualifiedNameNode> _principals;
    private bool _withGrantOption;

    public PrivilegeStatement2(TextRange textRange) : base(textRange)
    {
    }

    internal PrivilegesType GetPrivilegesType() => _privilegesType;

    internal void SetPrivilegesType(PrivilegesType value) => _privilegesType = value;

    [Child]
    internal OwnedList<PermissionNode> Permissions => _permissions ??= new OwnedList<PermissionNode>(this);

    [Child]
    internal SimpleName ObjectName
    {
        get => _objectName;
        set { _objectName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FullyQualifiedNameNode SecurableClass
    {
        get => _securableClass;
        set { _securableClass = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<FullyQualifiedNameNode> Principals => _principals ??= new OwnedList<FullyQualifiedNameNode>(this);

    internal bool GetWithGrantOption() => _withGrantOption;

    internal void SetWithGrantOption(bool value) => _withGrantOption = value;

    public override string NodeName => nameof(PrivilegeStatement2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_permissions != null)
            foreach (var item in _permissions)
                if (item != null) visitor.Visit(item);
        if (ObjectName != null) visitor.Visit(ObjectName);
        if (SecurableClass != null) visitor.Visit(SecurableClass);
        if (_principals != null)
            foreach (var item in _principals)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
