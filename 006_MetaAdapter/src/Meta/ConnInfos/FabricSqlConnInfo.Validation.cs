/*
 * The names that FabricSqlConnInfoValidator's messages give the settings it checks,
 * as the settings' Display attributes name them.
 */
namespace Meta.ConnInfos;

public partial record FabricSqlConnInfo
{
    public static class Validation
    {
        public const string ClientId = "Client ID";
        public const string DbUniqueIdName = "Database Unique ID";
    }
}
