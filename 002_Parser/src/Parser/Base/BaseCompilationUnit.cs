/*
 * Root node of a parsed script: it owns the top-level statements in the order they were added,
 * becomes their parent, and keeps the source ranges reported to it as syntax errors.
 */
using Parser.Base.Interfaces.Ast;

namespace Parser.Base;

public abstract class BaseCompilationUnit : AstNode
{
    private readonly List<TextRange> _syntaxErrors = new();
    protected readonly List<AstNode> _statements = new();

    protected BaseCompilationUnit(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// True when this unit has errors of its own, or when a direct statement carrying an inner
    /// compilation unit has entries in that inner unit's own error list; deeper nesting is not
    /// examined.
    /// </summary>
    public bool HasSyntaxErrors
    {
        get
        {
            if (this.SyntaxErrors.Count == 0)
                return this.Statements.Any(a => a is IHaveInnerCompilationUnit { InnerCompilationUnit.SyntaxErrors.Count: > 0 });
            return true;
        }
    }

    public IReadOnlyCollection<TextRange> SyntaxErrors => this._syntaxErrors;

    public void AddSyntaxError(TextRange textRange)
    {
        this._syntaxErrors.Add(textRange);
    }

    public void AddSyntaxErrors(IReadOnlyCollection<TextRange> syntaxErrors)
    {
        this._syntaxErrors.AddRange(syntaxErrors);
    }
    
    /// <summary>
    /// The cast throws when the statement is not an AstNode, and SetParentNode leaves a parent that
    /// is already set.
    /// </summary>
    public void AddStatement(IStatement stmt)
    {
        AstNode stmt1 = (AstNode)stmt;
        this._statements.Add(stmt1);
        stmt1.SetParentNode(this);
    }

    public void AddStatements(IEnumerable<IStatement> statements)
    {
        foreach (AstNode statement in statements)
        {
            this._statements.Add(statement);
            statement.SetParentNode(this);
        }
    }

    public IReadOnlyList<AstNode> Statements => this._statements;


    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Statements != null)
        {
            foreach (AstNode t1 in Statements)
            {
                if (t1 != null)
                    visitor.Visit(t1);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
