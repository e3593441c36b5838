/*
 * Bare DROP node holding a mutable DropWhat value and no child nodes.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Drop : Statement
{
    public Drop(TextRange textRange) 
        : base(textRange)
    {
    }
    
    public DropWhat What { get; set; }

    public override string NodeName => "DROP";
}
