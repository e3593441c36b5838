/*
 * DROP TRIGGER [IF EXISTS] names [ON DATABASE | ALL SERVER]: the trigger names, whether
 * IF EXISTS was written (AllScope) and the scope.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base;

internal sealed class DropTriggerStatement : Statement
{
    private OwnedList<FullyQualifiedNameNode> _names;
    private bool _allScope;
    private DropTriggerScope _scope;

    public DropTriggerStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<FullyQualifiedNameNode> Names => _names ??= new OwnedList<FullyQualifiedNameNode>(this);

    internal bool GetAllScope() => _allScope;

    internal void SetAllScope(bool value) => _allScope = value;

    internal DropTriggerScope GetScope() => _scope;

    internal void SetScope(DropTriggerScope value) => _scope = value;

    public override string NodeName => nameof(DropTriggerStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_names != null)
            foreach (var item in _names)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
