/*
 * Statement declaring a named object of a metadata type; Info defaults to the declared name's
 * Info.
 */
using Parser.Base.Binding;
using Meta;
namespace Parser.Base.Interfaces.Ast;

public interface IObjectDeclaration : IStatement
{
    IFullName DeclaredName { get; }

    MetadataObjectType ObjectType { get; }

    ContextInfo Info => DeclaredName.Info;
}
