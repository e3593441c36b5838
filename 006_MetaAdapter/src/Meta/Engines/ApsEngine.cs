/*
 * Behaves as the SQL Server engine, except that it reports the Aps engine type and always uses
 * encryption.
 */
using System;

using Meta.Interfaces;
using System.Data.Common;

using Meta.Extensions;
using Meta.Engines;

namespace Meta.Engines;

public class ApsEngine: SqlServerEngine
{
    public ApsEngine()
    { }
    public override EngineType Type =>EngineType.Aps;

    public override bool AlwaysUsesEncryption  => true;
}
