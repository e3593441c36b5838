/*
 * CREATE USER: the user name, where it comes from (UserTypeKind: FOR / FROM LOGIN, CERTIFICATE,
 * ASYMMETRIC KEY, EXTERNAL PROVIDER, WITHOUT LOGIN, a Windows principal) with the name that goes
 * with it (DefaultValue, CheckValue, Extra), a name given as keyword = name (BaseType) and the
 * WITH options (Members).
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base;

internal sealed class CreateUserTypeStatement : Statement
{
    private SimpleName _name;
    private CreateUserType _userTypeKind;
    private SimpleName _defaultValue;
    private SimpleName _checkValue;
    private SimpleName _extra;
    private SimpleName _baseType;
    private OwnedList<CreateUserNode> _members;

    public CreateUserTypeStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Name
    {
        get => _name;
        set { _name = value; value?.SetParentNode(this); }
    }

    internal CreateUserType GetUserTypeKind() => _userTypeKind;

    internal void SetUserTypeKind(CreateUserType value) => _userTypeKind = value;

    [Child]
    internal SimpleName DefaultValue
    {
        get => _defaultValue;
        set { _defaultValue = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName CheckValue
    {
        get => _checkValue;
        set { _checkValue = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Extra
    {
        get => _extra;
        set { _extra = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName BaseType
    {
        get => _baseType;
        set { _baseType = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<CreateUserNode> Members => _members ??= new OwnedList<CreateUserNode>(this);

    public override string NodeName => nameof(CreateUserTypeStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (DefaultValue != null) visitor.Visit(DefaultValue);
        if (CheckValue != null) visitor.Visit(CheckValue);
        if (Extra != null) visitor.Visit(Extra);
        if (BaseType != null) visitor.Visit(BaseType);
        if (_members != null)
            foreach (var item in _members)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
