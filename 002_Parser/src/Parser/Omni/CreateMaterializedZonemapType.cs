/*
 * Lists zonemap creation forms, as a query or on an object; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum CreateMaterializedZonemapType
    {
        Invalid,
        AsQuery,
        OnObject
    }
}
