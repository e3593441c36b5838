/*
 * A statement node holding a qualified name, a numeric literal, an option list, three simple
 * names, a list of option-flag clauses and a list of nested statements, plus two booleans. Single
 * children are re-parented by their setters, and both lists are created on demand with this node
 * as owner. The node also implements AlterableStatement and IMarkable. Visitors see the single
 * slots, then the clauses, then the nested statements, then the base children.
 */
using Parser.TSQL.Base.Ast;
using Parser.Base;

internal sealed class CompoundStatement8(TextRange range) : Statement(range), AlterableStatement, IMarkable
{
    /// <summary>
    /// Backs the public GetMarked and SetMarked pair that IMarkable callers use. It is plain state
    /// and is never visited.
    /// </summary>
    private bool marked;
    private bool isChecked;
    private OwnedList<OptionFlagsNode> clauses;
    private OwnedList<Statement> statements;
    private FullyQualifiedNameNode header;
    private NumericLiteral condition;
    private OptionListNode2 body;
    private SimpleName first;
    private SimpleName second;
    private SimpleName third;

    [Child]
    internal FullyQualifiedNameNode Header {
        get {
            return header;
        }
        set {
            header = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral Condition {
        get {
            return condition;
        }
        set {
            condition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OptionListNode2 Body {
        get {
            return body;
        }
        set {
            body = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName First {
        get {
            return first;
        }
        set {
            first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Second {
        get {
            return second;
        }
        set {
            second = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Third {
        get {
            return third;
        }
        set {
            third = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<OptionFlagsNode> Clauses {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            return clauses ?? (clauses = new OwnedList<OptionFlagsNode>(this));
        }
    }

    /// <summary>
    /// Public, unlike the other slots. The getter creates the list on first read, so callers append
    /// statements to it and never need a null check.
    /// </summary>
    [Child]
    public OwnedList<Statement> Statements {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            return statements ?? (statements = new OwnedList<Statement>(this));
        }
    }

    public bool GetMarked()
    {
        return marked;
    }

    public void SetMarked(bool value)
    {
        marked = value;
    }

    internal bool GetChecked()
    {
        return isChecked;
    }

    internal void SetChecked(bool value)
    {
        isChecked = value;
    }
    
    public override string NodeName => StringResolver.GetString(-322533164);

    /// <summary>
    /// Nested statements are visited after every clause, so a visitor meets this node's own parts
    /// before it descends into the statement list.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Header is not null) {
            visitor.Visit(Header);
        }

        if (Condition is not null) {
            visitor.Visit(Condition);
        }

        if (Body is not null) {
            visitor.Visit(Body);
        }

        if (First is not null) {
            visitor.Visit(First);
        }

        if (Second is not null) {
            visitor.Visit(Second);
        }

        if (Third is not null) {
            visitor.Visit(Third);
        }

        // Reading Clauses or Statements here allocates an empty owned list if none exists. Null
        // entries are skipped, so a list with a null hole still visits the rest in order.
        if (Clauses is not null) {
            foreach (var operationx in Clauses) {
                if (operationx is not null) {
                    visitor.Visit(operationx);
                }
            }
        }

        if (Statements is not null) {
            foreach (var statementx in Statements) {
                if (statementx is not null) {
                    visitor.Visit(statementx);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
