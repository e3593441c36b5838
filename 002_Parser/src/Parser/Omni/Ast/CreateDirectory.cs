/*
 * Declares a directory object from an identifier for its name and a string literal for its path.
 * It reports its identity through GetObjectName, DeclaredName and ObjectType, and visits the name,
 * then the path, then the base class's children.
 */
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;
using Meta;

namespace Parser.Omni.Ast
{
    public class CreateDirectory : ObjectDeclaration, ICreateDirectory
    {
        public CreateDirectory(TextRange textRange)
            : base(textRange)
        {
        }

        [Child]
        public Identifier DirectoryName { get; init { field = value; value?.SetParentNode(this); } }

        [Child]
        public StringLiteral PathName { get; init { field = value; value?.SetParentNode(this); } }

        /// <summary>
        /// Dereferences DirectoryName, so it must be set before the name is asked for; DeclaredName
        /// likewise builds a new name from it on each access.
        /// </summary>
        public override FullyQualifiedName GetObjectName()
            => DirectoryName.FullName2;

        /// <summary>
        /// Hides the inherited Scope so assignment goes through AttachScope while reads return the
        /// base value.
        /// </summary>
        public new Scope Scope { get => base.Scope; set => AttachScope(value); }
        public IFullName DeclaredName => FullName.Build(DirectoryName);
        public MetadataObjectType ObjectType => MetadataObjectType.Directory;

        public override string NodeName => $"Create Directory";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.DirectoryName is not null)
            { visitor.Visit(this.DirectoryName); }
            if (this.PathName is not null)
            { visitor.Visit(this.PathName); }

            base.AcceptChildren(ref visitor);
        }
    }
}
