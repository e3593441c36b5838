/*
 * Holds the optional staging log name identifier of a for-refresh clause; the identifier is
 * parented to this node when assigned and visited before the base class children, and a null name
 * is skipped.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class ForRefreshClause : AstNode
    {
        private Identifier stagingLogName;

        public ForRefreshClause(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Identifier StagingLogName
        {
            get => stagingLogName;
            init
            {
                stagingLogName = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => "ForRefreshClause";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (StagingLogName != null)
                visitor.Visit(StagingLogName);

            base.AcceptChildren(ref visitor);
        }
    }
}
