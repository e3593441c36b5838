/*
 * Models DISABLE TRIGGER with an optional target object and a list of trigger names. Assignment
 * parents the target and every non-null name to this node. Traversal visits OnObject first, then
 * the names in array order, then the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DisableTrigger : Statement
{
    public DisableTrigger(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public FullName? OnObject
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Has no default value, so it stays null when not initialized; AcceptChildren checks for that
    /// before looping.
    /// </summary>
    [Child]
    public FullName[] TriggerNames
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var child in value)
                    child?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => "DISABLE TRIGGER";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (OnObject != null) visitor.Visit(OnObject);
        if (TriggerNames != null)
        {
            foreach (var child in TriggerNames)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
