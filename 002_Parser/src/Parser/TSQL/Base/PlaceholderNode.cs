/*
 * Carries only a text range and a node name: it has no fields or children and does not override
 * AcceptChildren, so visiting it is left to the base class.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    internal sealed class PlaceholderNode : Parser.Base.AstNode
    {
        // Methods
        internal PlaceholderNode(Parser.Base.TextRange range) : base(range)
        {
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322620067);
    }
}
