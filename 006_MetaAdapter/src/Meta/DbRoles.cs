/*
 * Holds one database user's membership in the fixed database roles plus its deny flags, all set
 * once in the constructor. The query from QueryTemplate returns these columns in the same order as
 * the constructor's parameters.
 */
namespace Meta
{
    public class DbRoles
    {
        readonly string userName;
        readonly bool owner,
            accessAdmin,
            securityAdmin,
            ddlAdmin,
            dataReader,
            dataWriter,
            denyDataReader,
            denyDataWriter;
        
        public DbRoles(string pUserName, bool pOwner, bool pAccessAdmin, bool pSecurityAdmin, bool pDdlAdmin, bool pDataReader, bool pDataWriter, bool pDenyDataReader, bool pDenyDataWriter)
        {
            userName = pUserName;
            owner = pOwner;
            accessAdmin = pAccessAdmin;
            securityAdmin = pSecurityAdmin;
            ddlAdmin = pDdlAdmin;
            dataReader = pDataReader;
            dataWriter = pDataWriter;
            denyDataReader = pDenyDataReader;
            denyDataWriter = pDenyDataWriter;
        }
        
        /// <summary>
        /// The query joins users to their role memberships and groups by name and every flag, so it
        /// returns one row per distinct user-and-flags combination. Any literal brace added to this
        /// text must be doubled, because it passes through string.Format.
        /// </summary>
        public static string QueryTemplate(string dbName)
        {
            return string.Format(@"SELECT 
dp.name UserName, 
is_role_memberowner 'Owner', 
is_member_accessadmin 'AccessAdmin', 
is_member_securityadmin 'SecurityAdmin', 
is_member_ddladmin 'DDLAdmin', 
is_member_datareader 'DataReader', 
is_member_datawriter 'DataWriter', 
is_deny_datareader 'DenyDataReader', 
is_deny_datawriter 'DenyDataWriter' 
FROM [{0}].sys.sysusers AS dp
INNER JOIN [{0}].sys.database_role_members AS dm ON dm.member_principal_id = dp.uid
GROUP BY
dp.name,
is_role_memberowner, 
is_member_accessadmin, 
is_member_securityadmin, 
is_member_ddladmin, 
is_member_datareader, 
is_member_datawriter, 
is_deny_datareader, 
is_deny_datawriter;", dbName.Replace("]", "]]"));
        }
        
        public string UserName => userName;
        public bool Owner => owner;
        public bool AccessAdmin => accessAdmin;
        public bool SecurityAdmin => securityAdmin;
        public bool DdlAdmin => ddlAdmin;
        public bool DataReader => dataReader;
        public bool DataWriter => dataWriter;
        public bool DenyDataReader => denyDataReader;
        public bool DenyDataWriter => denyDataWriter;
    }
}
