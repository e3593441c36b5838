/*
 * Models an XML extraction call with up to three expression children, each parented to this node
 * when assigned through its init accessor. AcceptChildren visits them in the order Expression,
 * XPath, Namespace, skips any that are absent, and then continues with the Expression base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class ExtractXmlFunction : Expression
    {
        private Expression expression;
        private Expression xPath;
        /// <summary>
        /// The underscore prefix is needed because namespace is a C# keyword; the value may stay
        /// null and is then not visited.
        /// </summary>
        private Expression _namespace;

        public ExtractXmlFunction(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Expression Expression
        {
            get => expression;
            init
            {
                expression = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Expression XPath
        {
            get => xPath;
            init
            {
                xPath = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Expression Namespace
        {
            get => _namespace;
            init
            {
                _namespace = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => "ExtractXmlFunction";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // This order is fixed here, and a visitor that records children by position depends on
            // it.
            if (Expression != null)
                visitor.Visit(Expression);

            if (XPath != null)
                visitor.Visit(XPath);

            if (Namespace != null)
                visitor.Visit(Namespace);

            base.AcceptChildren(ref visitor);
        }
    }
}
