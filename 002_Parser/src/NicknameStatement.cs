/*
 * Db2 statement describing a nickname: a kind value kept outside the tree, an identifier name, a
 * qualified target name and a list of column definition nodes. The setters parent the single
 * children to this statement, and the list is created on first read with this statement as owner.
 * AcceptChildren visits the name, the target, then each non-null column definition, then the base
 * traversal.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;

internal sealed class NicknameStatement : Parser.Db2.Ast.Statement
{
    /// <summary>
    /// The kind is a plain value that the visitor never reaches, so it must be read through
    /// GetNicknameType.
    /// </summary>
    private NicknameType _nicknameType;
    private OwnedList<ColumnDefinitionNode8> _nicknames;
    private IdentifierExpression _name;
    private QualifiedName2 _target;

    public NicknameStatement(TextRange textRange) : base(textRange) { }

    internal NicknameType GetNicknameType() => _nicknameType;

    internal void SetNicknameType(NicknameType value) => _nicknameType = value;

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
    internal QualifiedName2 Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ColumnDefinitionNode8> Nicknames
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _nicknames ??= new OwnedList<ColumnDefinitionNode8>(this);
    }

    public override string NodeName => StringResolver.GetString(-322514630);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (Nicknames != null)
        {
            foreach (ColumnDefinitionNode8 nickname in Nicknames)
            {
                if (nickname != null)
                {
                    visitor.Visit(nickname);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
