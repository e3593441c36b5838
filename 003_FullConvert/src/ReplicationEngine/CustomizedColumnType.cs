/*
 * Kinds of customized column; zero marks an unset value, and real kinds start at one.
 */
namespace ReplicationEngine
{
    public enum CustomizedColumnType
    {
        Invalid = 0,
        Mapped = 1,
        SourceExpression = 2,
        TargetExpression = 3,
        UserDefined = 4
    }
}
