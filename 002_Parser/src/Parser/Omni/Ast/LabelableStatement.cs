/*
 * Abstract statement base that adds an optional Label child. Unlike most nodes its accessor is set
 * rather than init, so a label can be attached after construction, and the label is visited before
 * the base walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public abstract class LabelableStatement(Parser.Base.TextRange textRange) : Statement(textRange)
    {
        [Child]
        public Label? Label { get; set => SetNode(ref field, value); }

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Label is not null)
                visitor.Visit(Label);

            base.AcceptChildren(ref visitor);
        }
    }
}
