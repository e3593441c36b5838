/*
 * Lists create-domain constraint kinds. Unlike AlterDomainConstraintType, this enum starts with
 * Invalid, so Nullability is 1 here but 0 there.
 */
namespace Parser.Omni
{
    public enum CreateDomainConstraintType
    {
        Invalid,
        Nullability,
        Check
    }
}
