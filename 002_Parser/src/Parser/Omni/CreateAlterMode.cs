/*
 * Picks create or alter mode. There is no Invalid member, so the default is Create.
 */
namespace Parser.Omni
{
    public enum CreateAlterMode
    {
        Create,
        Alter,
    }
}
