/*
 * Represents a CREATE VIEW statement: a view name, the SELECT that defines it, view attributes and
 * optional column aliases. Name and Select are made children of the view when set. AcceptChildren
 * visits the name, the query, each attribute and each alias in that order.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;

namespace Parser.Omni.Ast
{
    public class CreateView : ObjectDeclaration
    {
        public CreateView(TextRange textRange) : base(textRange)
        {
        }

        /// <summary>
        /// Hides ObjectDeclaration's Name. GetObjectName reads this one without a null check, so it
        /// must be set for the view to report its name.
        /// </summary>
        [Child]
        public new FullName Name
        {
            get => name;
            init
            {
                name = value;
                value?.SetParentNode(this);
            }
        }
        private FullName name;

        [Child]
        public Select Select
        {
            get => select;
            init
            {
                select = value;
                value?.SetParentNode(this);
            }
        }
        private Select select;

        /// <summary>
        /// Defaults to an empty array through a collection expression, so the loop in
        /// AcceptChildren has nothing to walk unless attributes are given.
        /// </summary>
        private readonly ViewAttribute[] attributes = [];
        public ViewAttribute[] Attributes
        {
            get => attributes;
            init
            {
                attributes = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        [Child]
        public Identifier[] Aliases
        {
            get => aliases;
            init
            {
                aliases = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }
        private Identifier[] aliases;

        public override FullyQualifiedName GetObjectName() => this.Name.FullName2;

        public override string NodeName => "CREATE VIEW";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null) visitor.Visit(Name);
            if (Select != null) visitor.Visit(Select);
            if (Attributes != null) foreach (var item in Attributes) if (item != null) visitor.Visit(item);
            if (Aliases != null) foreach (var item in Aliases) if (item != null) visitor.Visit(item);
            base.AcceptChildren(ref visitor);
        }
    }
}
