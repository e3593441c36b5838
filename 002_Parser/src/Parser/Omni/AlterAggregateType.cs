/*
 * Lists alter-aggregate actions. RenameTo is 0 and therefore the default, while Invalid is 3.
 */
namespace Parser.Omni
{
    public enum AlterAggregateType
    {
        RenameTo,
        OwnerTo,
        SetSchema,
        Invalid
    }
}
