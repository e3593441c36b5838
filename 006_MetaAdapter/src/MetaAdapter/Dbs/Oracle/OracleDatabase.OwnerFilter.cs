/*
 * Builds the owner list that limits every dictionary query. SetSchema, called from the ConnInfo
 * constructor, stores a comma-separated list of quoted names in ownerWhere, and OwnerWhereFor
 * wraps it into an AND fragment for a given owner column.
 */
using Meta;
using Util.Extensions;

namespace MetaAdapter.Dbs.Oracle;

public partial class OracleDatabase
{
    private string? ownerWhere;

    private void SetSchema()
    {
        if (Info.Username.IsNullOrWhiteSpace()) return;

        var userName = Info.Username;
        // Unquoted names are uppercased like Oracle identifiers and quoted ones keep their case. A
        // user app_user with extra owners "sys, mdsys" gives 'APP_USER','SYS','MDSYS', with the
        // connected user first.
        userName = userName.StartsWith('"') && userName.EndsWith('"')
            ? userName
            : userName.ToUpperInvariant();
        userName = userName.Replace("\"", string.Empty);
        userName = "'" + Escape(userName) + "'";

        if (Info.IncludeSystemTableOwners.HasContent())
        {
            var ownersToInclude = Info.IncludeSystemTableOwners.Split(',', StringSplitOptions.RemoveEmptyEntries | StringSplitOptions.TrimEntries);
            ownersToInclude = [.. ownersToInclude.Select(static a => (a.StartsWith('"') && a.EndsWith('"') ? a : a.ToUpperInvariant()).Replace("\"", string.Empty)).Select(a => "'" + Escape(a) + "'")];
            ownerWhere = ownersToInclude.Join(",");
        }

        ownerWhere = ownerWhere.HasContent() ? userName + "," + ownerWhere : userName;
    }

    private string OwnerWhereFor(string ownerColumn)
    {
        // The fragment starts with AND, so callers put it after an existing condition such as
        // WHERE 1=1. Owners matching APEX_% are excluded even when listed.
        return $""" and {ownerColumn} in ({ownerWhere}) and {ownerColumn} not like 'APEX_%' """;
    }
}
