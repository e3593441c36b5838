/*
 * Names an enum whose members a node class uses as its leaf values (kinds, options), next to the
 * [Child] attribute that marks its child nodes.
 */
namespace Parser.Base;

[AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = false)]
public sealed class UseLeavesAttribute : Attribute
{
    public UseLeavesAttribute(Type leafType)
    {
        LeafType = leafType;
    }

    public Type LeafType { get; }
}
