/*
 * Lists domain constraint kinds. There is no Invalid member, so the default is Nullability (0).
 */
namespace Parser.Omni
{
    public enum AlterDomainConstraintType
    {
        Nullability,
        Check
    }
}
