/*
 * LOCAL or USER time zone keyword; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Time zone keyword: LOCAL or USER.</summary>
    internal enum TimeZoneKw
    {
        Invalid,
        Local,
        User
    }
}
