/*
 * Holds the qualified name and DDL text of an Oracle package header and of its body; the caller
 * must set both.
 */
using Meta;
using System.Diagnostics.CodeAnalysis;

namespace MetaAdapter.Dbs.Oracle;

public class OraclePackageHeader
{
    public QualifiedName Name { get; set; } = null!;
    public string Ddl { get; set; } = null!;
}

public class OraclePackageBody
{
    public QualifiedName Name { get; set; } = null!;
    public string Ddl { get; set; } = null!;
}
