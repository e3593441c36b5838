/*
 * Represents an external table clause as a node that cannot change after it is built. The two
 * flags and two child nodes are set once, through init accessors, during object initialization.
 * Each child setter links the child back to this node as its parent. AcceptChildren visits the
 * non-null children in a fixed order and then hands off to the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class ExternalTableClause : AstNode
    {
        private readonly bool oracleLoader;
        private readonly bool unlimited;

        private ExternalDataProperties externalDataProperties;
        private Expression integer;

        public ExternalTableClause(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public ExternalDataProperties ExternalDataProperties
        {
            get => externalDataProperties;
            init
            {
                externalDataProperties = value;
                // A parent link is set only when a value is given; assigning null leaves the
                // property empty and reparents nothing.
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Expression Integer
        {
            get => integer;
            init
            {
                integer = value;
                value?.SetParentNode(this);
            }
        }

        public bool OracleLoader
        {
            get => oracleLoader;
            init => oracleLoader = value;
        }

        public bool Unlimited
        {
            get => unlimited;
            init => unlimited = value;
        }

        public override string NodeName => "ExternalTableClause";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (ExternalDataProperties != null)
                visitor.Visit(ExternalDataProperties);

            if (Integer != null)
                visitor.Visit(Integer);

            base.AcceptChildren(ref visitor);
        }
    }
}
