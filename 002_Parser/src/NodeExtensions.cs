/*
 * Helpers of the T-SQL tree that the Omni converters call (written from those callers).
 * ToIdentifier wraps a single identifier as a one-part multi-part name, for the slots that take a
 * FullyQualifiedNameNode; null stays null.
 */
using Parser.Base;

internal static class NodeExtensions
{
    internal static FullyQualifiedNameNode? ToIdentifier(this SimpleName? name)
    {
        if (name is null)
        {
            return null;
        }

        return new FullyQualifiedNameNode(name.TextRange)
        {
            ObjectIdentifier = name
        };
    }
}
