/*
 * Lists the actions an alter-domain statement can take, from Invalid at 0 up to ValidateConstraint
 * at 11.
 */
namespace Parser.Omni
{
    public enum AlterDomainType
    {
        Invalid,
        AddDomainConstraint,
        DropConstraint,
        DropDefault,
        DropNotNull,
        OwnerTo,
        RenameConstraint,
        SetDefault,
        RenameTo,
        SetNotNull,
        SetSchema,
        ValidateConstraint
    }
}
