/*
 * Represents a CREATE TYPE BODY statement as a CanReplace flag and a source node. The source
 * becomes this statement's child and is the only child visited before the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public class CreateTypeBody : Statement
    {
        public CreateTypeBody(TextRange textRange) : base(textRange)
        {
        }

        private readonly bool canReplace;
        public bool CanReplace { get => canReplace; init => canReplace = value; }

        private PlsqlTypeBodySource source;
        [Child]
        public PlsqlTypeBodySource Source { get => source; init { source = value; value?.SetParentNode(this); } }

        public override string NodeName => "CREATE TYPE BODY";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Source != null) visitor.Visit(Source);
            base.AcceptChildren(ref visitor);
        }
    }
}
