/*
 * Lists create-aggregate forms, with or without ordering; Invalid is the zero value.
 */
namespace Parser.Omni
{
    public enum CreateAggregateType
    {
        Invalid,
        Orderby,
        WithOutOrderby,
    }
}
