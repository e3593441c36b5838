/*
 * Describes a Teradata statistics-collection spec: a spec kind and a sample flag kept as plain
 * values, a qualified name, an identifier target, and a lazily created column list owned by this
 * node. Visitors walk Name, then Target, then each non-null column in list order, and then the
 * base class's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;

internal sealed class CollectStatisticsNode : AstNode
{
    /// <summary>
    /// The kind and the sample flag are not children, so a visitor cannot reach them; read them
    /// through their Get methods.
    /// </summary>
    private CollectStatisticsSpecKind specKind;
    private bool sample;
    private OwnedList<Parser.Teradata.Ast.Expression> columns;
    private QualifiedNameExpression name;
    private IdentifierNode target;

    public CollectStatisticsNode(TextRange textRange) : base(textRange)
    {
    }

    internal CollectStatisticsSpecKind GetSpecKind() => this.specKind;

    internal void SetSpecKind(CollectStatisticsSpecKind value) => this.specKind = value;

    internal bool GetSample() => this.sample;

    internal void SetSample(bool value) => this.sample = value;

    [Child] internal QualifiedNameExpression Name 
    {
        get => this.name;
        set
        {
            this.name = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal IdentifierNode Target 
    {
        get => this.target;
        set
        {
            this.target = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OwnedList<Parser.Teradata.Ast.Expression> Columns 
    {
        // The first read allocates the list with this node as owner, so columns are added through
        // this getter rather than assigned.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this.columns ?? (this.columns = new OwnedList<Parser.Teradata.Ast.Expression>(this));
    }

    public override string NodeName => StringResolver.GetString(-322621401);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);
        if (Target != null)
            visitor.Visit(Target);
        if (Columns != null)
            foreach (var item in Columns)
            {
                if (item != null)
                    visitor.Visit(item);
            }

        base.AcceptChildren(ref visitor);
    }
}
