/*
 * Statement node built from a header, a body and a footer child, plus two owned lists of
 * declarations and constraints, and an on/off flag. Single children are reparented when set, and
 * the lists are created on first read with this statement as owner. Traversal goes header, body,
 * footer, then every declaration, then every constraint, skipping null slots and null entries,
 * with the base statement last.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

#nullable enable
internal sealed class CompoundStatement : Statement
{
    /// <summary>
    /// Plain state toggled through SetEnabled. It has no effect on traversal and is never visited.
    /// </summary>
    private bool enabled;
    private OwnedList<DmlOperationNode> declarations;
    private OwnedList<CreateSecurityPolicyNode> constraints;
    private FullyQualifiedNameNode header;
    private OnOffOptionNode body;
    private OnOffOptionNode footer;
    public CompoundStatement(TextRange a) : base(a)
    {
    }
    internal bool IsEnabled()
    {
        return this.enabled;
    }
    internal void SetEnabled(bool a)
    {
        this.enabled = a;
    }
    [Child]
    internal FullyQualifiedNameNode Header
    {
        set
        {
            this.header = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.header;
        }
    }
    [Child]
    internal OnOffOptionNode Body
    {
        set
        {
            this.body = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.body;
        }
    }
    [Child]
    internal OnOffOptionNode Footer
    {
        set
        {
            this.footer = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.footer;
        }
    }
    [Child]
    internal OwnedList<DmlOperationNode> Declarations
    {
        get
        {
            return this.declarations ?? (this.declarations = new OwnedList<DmlOperationNode>(this));
        }
    }
    [Child]
    internal OwnedList<CreateSecurityPolicyNode> Constraints
    {
        get
        {
            return this.constraints ?? (this.constraints = new OwnedList<CreateSecurityPolicyNode>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322554835);
        }
    }
    /// <summary>
    /// The single children always come before any list entry, whatever order they were assigned in.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Header != null)
        {
            a.Visit(this.Header);
        }
        if (this.Body != null)
        {
            a.Visit(this.Body);
        }
        if (this.Footer != null)
        {
            a.Visit(this.Footer);
        }
        // Reading Declarations or Constraints allocates the list if it is missing. Running a
        // visitor over a fresh node therefore leaves two empty owned lists behind, and these
        // checks always pass.
        if (this.Declarations != null)
        {
            foreach (DmlOperationNode declaration in this.Declarations)
            {
                if (declaration != null)
                {
                    a.Visit(declaration);
                }
            }
        }
        if (this.Constraints != null)
        {
            foreach (CreateSecurityPolicyNode constraint in this.Constraints)
            {
                if (constraint != null)
                {
                    a.Visit(constraint);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
