/*
 * The shared T-SQL engine description behind the SQL Server, Sybase and Synapse semantic engines
 * (written from them and from the binders that read its name sets): identifiers are quoted with
 * square brackets, are limited to 128 characters and may be schema-qualified, and the type is SQL
 * Server unless a dialect overrides it. The name sets (reserved words, built-in procedures and
 * functions) hold words that only the program's hidden strings spell, which no caller names, so
 * they start empty: a binder then finds no built-in by name.
 */
using System;
using System.Collections.Frozen;
using Meta;

namespace Parser.TSQL.Base;

public abstract class BaseTSqlSemanticEngine : BaseEngine
{
    public override char OpeningDelimiter => '[';

    public override char ClosingDelimiter => ']';

    public override int MaxIdentifierLength => 128;

    public override EngineType Type => EngineType.SQLServer;

    public override bool SupportsSchemas => true;

    internal static readonly FrozenSet<string> ReservedWords = FrozenSet<string>.Empty;

    internal static readonly FrozenSet<string> BuiltInProcedures = FrozenSet<string>.Empty;

    internal static readonly FrozenSet<string> BuiltInProcedureNames = FrozenSet<string>.Empty;

    internal static readonly FrozenSet<string> BuiltInFunctions = FrozenSet<string>.Empty;

    internal static readonly FrozenSet<string> BuiltInParameterlessFunctions = FrozenSet<string>.Empty;

    internal static readonly FrozenSet<string> ExecMap = FrozenSet<string>.Empty;

    internal static readonly FrozenSet<string> antk = FrozenSet<string>.Empty;

    internal static readonly FrozenSet<string> antl = FrozenSet<string>.Empty;

    internal static readonly FrozenSet<string> antm = FrozenSet<string>.Empty;
}
