/*
 * Extends a bound name with an optional error code, given at construction or replaced later
 * through SetErrorCode. The two constructors take the code and the construct in opposite order, so
 * named arguments keep them from being swapped.
 */
using Parser.Base.Interfaces;

namespace Parser.Base.Binding;

public class ExceptionContextInfo : ContextInfo
{
    private long? ErrorCodeField;
    
    public ExceptionContextInfo(INameNode node, ResolvedKind resolvedAs, ContextType type, long? errorCode = null,
        AstNode? construct = null)
        : base(node, resolvedAs, type, construct)
    {
        AssignErrorCode(errorCode);
    }

    public ExceptionContextInfo(Meta.FullyQualifiedName fqn, ResolvedKind resolvedAs, ContextType type,
        AstNode? construct = null, long? errorCode = null)
        : base(fqn, resolvedAs, type, construct)
    {
        AssignErrorCode(errorCode);
    }

    /// <summary>
    /// Null when no code was given.
    /// </summary>
    public long? ErrorCode => ErrorCodeField;
    
    private void AssignErrorCode(long? value) => ErrorCodeField = value;

    public void SetErrorCode(long? errorCode) => AssignErrorCode(errorCode);
}
