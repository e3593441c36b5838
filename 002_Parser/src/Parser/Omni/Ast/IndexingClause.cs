/*
 * A childless leaf node; only its text range and display name tell it apart.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast
{
    public class IndexingClause : AstNode
    {
        public IndexingClause(TextRange textRange) : base(textRange)
        { }

        public override String NodeName => "Indexing clause";
    }
}
