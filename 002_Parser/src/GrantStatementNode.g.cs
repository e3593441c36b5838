using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
using OldBase = Parser.Db2.Ast;

internal sealed class GrantStatementNode : OldBase.Statement
{
    private GrantType _GrantType;
    private GrantTargetType _GrantTargetType;
    private RevokeByType _RevokeByType;
    private bool _FirstFlag;
    private bool _SecondFlag;
    private bool _ThirdFlag;
    private OwnedList<GrantStatement2> _Privileges;
    private OwnedList<GrantItem> _Grantees;
    private QualifiedName2 _Subject;
    private QualifiedName2 _Recipient;
    public GrantStatementNode(TextRange textRange) : base(textRange) { }

    internal GrantType GetGrantType() => _GrantType;
    internal void SetGrantType(GrantType grantType) { _GrantType = grantType; }

    internal GrantTargetType GetTargetType() => _GrantTargetType;
    internal void SetTargetType(GrantTargetType grantTargetType) { _GrantTargetType = grantTargetType; }

    internal RevokeByType GetRevokeBy() => _RevokeByType;
    internal void SetRevokeBy(RevokeByType revokeByType) { _RevokeByType = revokeByType; }

    internal bool GetFirstFlag() => _FirstFlag;
    internal void SetFirstFlag(bool firstFlag) { _FirstFlag = firstFlag; }

    internal bool GetSecondFlag() => _SecondFlag;
    internal void SetSecondFlag(bool secondFlag) { _SecondFlag = secondFlag; }

    internal bool GetThirdFlag() => _ThirdFlag;
    internal void SetThirdFlag(bool thirdFlag) { _ThirdFlag = thirdFlag; }

    [Child] internal QualifiedName2 Subject { get => _Subject; set { _Subject = value; value?.SetParentNode(this); } }
    [Child] internal QualifiedName2 Recipient { get => _Recipient; set { _Recipient = value; value?.SetParentNode(this); } }
    [Child] internal OwnedList<GrantStatement2> Privileges { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _Privileges ?? (_Privileges = new OwnedList<GrantStatement2>(this)); }
    [Child] internal OwnedList<GrantItem> Grantees { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _Grantees ?? (_Grantees = new OwnedList<GrantItem>(this)); }

    public override string NodeName => "GrantStatement";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Subject != null) visitor.Visit(Subject);
        if (Recipient != null) visitor.Visit(Recipient);
        if (Privileges != null)
        {
            var _loop_ = Privileges;
            foreach (var item in _loop_)
            {
                if (item != null) visitor.Visit(item);
            }
        }
        if (Grantees != null)
        {
            var _loop_ = Grantees;
            foreach (var item in _loop_)
            {
                if (item != null) visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
