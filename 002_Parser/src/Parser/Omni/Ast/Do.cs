/*
 * Models a DO statement holding expressions, an optional definition string and an optional
 * language name. The init accessors parent each assigned node to this statement.
 */
using System.Collections.Immutable;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Do : Statement
{
    public Do(TextRange textRange)
        : base(textRange)
    {
    }
    
    /// <summary>
    /// Defaults to an empty array, so a DO with no expressions visits nothing here; null entries
    /// are skipped.
    /// </summary>
    [Child]
    public Expression[] Expressions 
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
    } = [];
    
    [Child]
    public StringLiteral? Definition 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public Identifier? LanguageName 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "DO";

    /// <summary>
    /// Visits Definition and LanguageName before Expressions, although Expressions is declared
    /// first, then the base children; a visitor that depends on order sees the definition string
    /// first.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Definition != null) visitor.Visit(Definition);
        if (LanguageName != null) visitor.Visit(LanguageName);
        if (Expressions != null)
        {
            foreach (var child in Expressions)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
