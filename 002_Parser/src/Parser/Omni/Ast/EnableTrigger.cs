/*
 * Statement naming an object and a list of trigger names to enable on it. The object name and each
 * trigger name are linked to this node on initialization. Traversal visits OnObject first, then
 * each non-null trigger name, then the base statement's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class EnableTrigger : Statement
{
    private FullName _onObject;
    private FullName[] _triggerNames;

    public EnableTrigger(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// OnObject may be left null; AcceptChildren then visits only the trigger names.
    /// </summary>
    [Child]
    public FullName? OnObject
    {
        get => _onObject;
        init
        {
            _onObject = value!;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName[]? TriggerNames
    {
        get => _triggerNames;
        init
        {
            _triggerNames = value!;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(EnableTrigger);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (OnObject != null)
            visitor.Visit(OnObject);

        if (TriggerNames != null)
            foreach (var child in TriggerNames)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
