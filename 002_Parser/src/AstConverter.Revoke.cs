/*
 * Converts REVOKE both ways through GrantStatement3: the securable sits in Grantee, the principals
 * in Grantees, and CASCADE in the grant-option setting.
 */
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;
using Parser.TSQL.Base;

internal partial class AstConverter
{
    internal GrantStatement3[] ConvertRevokeToBase(Revoke? a)
    {
        // A null statement yields an empty statement array.
        if (a is null)
            return [];

        // Throws unless there is something to revoke (ALL, or at least one permission) and at
        // least one principal; for example, a statement with no principals throws even when ALL is
        // set.
        if ((!a.All && (a.Permissions?.Length ?? 0) == 0) || (a.Principals?.Length ?? 0) == 0)
            throw new TranspilationNotImplementedException(nameof(ConvertRevokeToBase), nameof(Revoke));

        var ret = new GrantStatement3(a.TextRange)
        {
            Grantee = ToInternalFullName(a.Securable),
        };

        ret.SetWithGrantOption(a.Cascade);
        ret.SetPrivilegesType(a.All ? Parser.TSQL.Base.PrivilegesType.AllPrivileges : Parser.TSQL.Base.PrivilegesType.SpecificPrivileges);

        // Listed permissions are copied even when ALL is set.
        if (a.Permissions is { Length: > 0 })
            foreach (var it in a.Permissions)
                ret.Permissions.Add(ToBasePermission(it));

        if (a.Principals is { Length: > 0 })
            foreach (var it in a.Principals)
                ret.Grantees.Add(ToInternalFullName(it));

        return [ret];
    }

    internal Parser.Omni.Ast.Revoke ConvertRevokeFromBase(GrantStatement3 a)
    {
        // Securable becomes null when Grantee is null; the permission and principal arrays are
        // always built, and may be empty.
        var ret = new Revoke(a.TextRange)
        {
            Securable = a.Grantee is null
                ? null
                : ToOmniFullName(a.Grantee),
            Cascade = a.GetWithGrantOption(),
            All = a.GetPrivilegesType() == Parser.TSQL.Base.PrivilegesType.AllPrivileges,
            Permissions = a.Permissions.Select(ToOmniPermission).ToArray(),
            Principals = a.Grantees.Select(ToOmniFullName).ToArray(),
        };

        return ret;
    }
}
