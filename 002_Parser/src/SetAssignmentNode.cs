/*
 * Tree node for a Db2 assignment. It stores an assignment-type enum as a plain field, a single
 * Target variable and Value expression, and a lazily created list of further variable
 * declarations. AcceptChildren visits Target, then Value, then each list entry, skipping nulls,
 * and finishes with the base class.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;

internal sealed class SetAssignmentNode : AstNode
{
    private SetAssignmentType _assignmentType;
    /// <summary>
    /// Null until Assignments is first read; that read creates an OwnedList owned by this node.
    /// </summary>
    private OwnedList<VariableDeclarationNode>? _assignments;
    private VariableDeclarationNode? _target;
    private Parser.Db2.Ast.Expression? _value;

    public SetAssignmentNode(TextRange range) : base(range)
    {
    }

    internal SetAssignmentType GetAssignmentType()
    {
        return _assignmentType;
    }

    internal void SetAssignmentType(SetAssignmentType value)
    {
        _assignmentType = value;
    }

    [Child]
    internal VariableDeclarationNode? Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal Parser.Db2.Ast.Expression? Value
    {
        get => _value;
        set { _value = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<VariableDeclarationNode> Assignments
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)] get => _assignments ??= new OwnedList<VariableDeclarationNode>(this);
    }


    public override string NodeName => "Semantic Variable To Variable Of Collection Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Value != null)
        {
            visitor.Visit(Value);
        }

        // A walk reads Assignments and so creates the empty list if it was never used.
        if (Assignments != null)
        {
            foreach (VariableDeclarationNode child in Assignments)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
