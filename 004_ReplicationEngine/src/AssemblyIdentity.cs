/*
 * Holds a company, assembly name and edition set through the constructor and changeable
 * afterwards, and derives version display names from the assembly name. The Deconstruct method
 * lets callers write var (company, name, edition) = identity.
 */
using System.Text;

public sealed record AssemblyIdentity
{
    private string company;

    private string assemblyName;

    private string edition;

    public AssemblyIdentity(string company, string assemblyName, string edition)
    {
        this.company = company;
        this.assemblyName = assemblyName;
        this.edition = edition;
    }

    public string GetCompany() => company;

    public void SetCompany(string value) => company = value;

    public string GetAssemblyName() => assemblyName;

    public void SetAssemblyName(string value) => assemblyName = value;

    public string GetEdition() => edition;

    public void SetEdition(string value) => edition = value;

    /// <summary>
    /// Joins the assembly name, a resource separator and Util.Helper.AssemblyShortVersion;
    /// GetFullVersionName differs only in using AssemblyFullVersion.
    /// </summary>
    internal string GetShortVersionName()
        => GetAssemblyName() + ResourceStrings.GetString(-1948832231) + Util.Helper.AssemblyShortVersion;

    internal string GetFullVersionName()
        => GetAssemblyName() + ResourceStrings.GetString(-1948832231) + Util.Helper.AssemblyFullVersion;

    public void Deconstruct(out string company, out string assemblyName, out string edition)
    {
        company = GetCompany();
        assemblyName = GetAssemblyName();
        edition = GetEdition();
    }

    /// <summary>
    /// Prints company, assembly name and edition in constructor order.
    /// </summary>
    private bool PrintMembers(StringBuilder builder)
    {
        builder.Append(ResourceStrings.GetString(-1948832256));
        builder.Append(GetCompany());
        builder.Append(ResourceStrings.GetString(-1948799659));
        builder.Append(GetAssemblyName());
        builder.Append(ResourceStrings.GetString(-1948832203));
        builder.Append(GetEdition());
        return true;
    }
}
