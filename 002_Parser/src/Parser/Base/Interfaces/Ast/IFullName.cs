/*
 * Name with an optional database, an optional schema and a required object. The defaults derive
 * the names, the star check and binding info from these parts.
 */
using Parser.Base.Binding;

namespace Parser.Base.Interfaces.Ast;

public interface IFullName : INameNode
{
    IIdentifier? GetDatabase();

    IIdentifier? GetSchema();

    IIdentifier GetObject();

    string GetObjectName() => GetObject().Name;

    string GetSchemaName() => GetSchema()?.Name ?? string.Empty;

    bool IsStar => GetObjectName() == "*";

    ContextInfo Resolve(ResolvedKind resolvedKind, ContextType contextType) => new(this, resolvedKind, contextType, null);
}
