/*
 * Records a deferrable option as two independent init-only flags, Not and Deferrable. Both are
 * false unless set, and the node has no children to visit.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DefferableItem : AstNode
    {
        private readonly bool _not;
        private readonly bool _deferrable;
        public DefferableItem(TextRange textRange) : base(textRange)
        {
        }
        
        
        public bool Not { get => _not; init => _not = value; }
        public bool Deferrable { get => _deferrable; init => _deferrable = value; }

        public override string NodeName => "DefferableItem";
    }
}
