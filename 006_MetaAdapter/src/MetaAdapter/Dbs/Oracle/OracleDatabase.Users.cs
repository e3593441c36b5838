/*
 * Exposes the owner-level collections as array copies and adds two user-level helpers.
 * UserExistsAsync counts matching all_users rows through a bound parameter.
 * DropAllObjectsBelongingToUser runs one PL/SQL block that loops over the user's objects of the
 * listed types and drops each, returning a success or failure result.
 */
using Meta;
using Meta.Model;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Oracle;

public partial class OracleDatabase
{
    public DbFile[] DatabaseFiles => files.Values.ToArray();
    public DbRoles[] DatabaseRoles => roles.Values.ToArray();
    public DBAssembly[] Assemblies => assemblies.Values.ToArray();
    public Rule[] Rules => rules.Values.ToArray();

    public async Task<bool> UserExistsAsync(string username)
    {
        var param = new CommandParameter("username", username, ColumnType.VARCHAR);
        var result = await ExecuteScalarAsync("SELECT COUNT(*) FROM all_users WHERE username = :username", [param]);
        return result.ToNullableInteger() > 0;
    }
    public ResultTuple DropAllObjectsBelongingToUser(string user)
    {
        // Tables are dropped with CASCADE CONSTRAINTS. Each drop has its own exception handler, so
        // one failing object does not stop the loop.
        var ddl = $"begin for cur_rec in (select owner, object_name , object_type from all_objects where object_type in ('PROCEDURE','FUNCTION', 'TABLE','VIEW','PACKAGE','TYPE','JAVA CLASS','SEQUENCE') and owner = '{Escape(user)}') loop begin if cur_rec.object_type = 'TABLE' then execute immediate 'DROP '|| cur_rec.object_type || ' ' || cur_rec.owner || '.' || cur_rec.object_name || ' CASCADE CONSTRAINTS '; else execute immediate 'DROP '|| cur_rec.object_type || ' ' || cur_rec.owner || '.' || cur_rec.object_name; end if; exception when others then null; end; end loop; end; ";

        try
        {
            ExecuteSql(ddl, 30);
            return ResultTuple.Success;
        }
        catch (Exception ex)
        {
            return ResultTuple.Failure(ex.Message, "Oracle_database_error");
        }
    }
}
