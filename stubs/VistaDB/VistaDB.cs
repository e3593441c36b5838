// Stand-in for VistaDB, which no registry serves: the namespaces VistaDB (parameter types) and
// VistaDB.DDA (packing a database file, which needs the engine that isn't here, so it throws), with only
// what 006_MetaAdapter's Dbs/VistaDb/VistaDbDatabase.cs calls. The provider is in VistaDB.Provider.cs.

namespace VistaDB
{
    /// <summary>The VistaDB types a parameter is bound as (those the adapter maps to).</summary>
    public enum VistaDBType
    {
        BigInt,
        Bit,
        Blob,
        Date,
        DateTime,
        Decimal,
        Float,
        Int,
        Money,
        NChar,
        NText,
        NVarChar,
        SmallInt,
        Text,
        Time,
        TinyInt,
        VarChar
    }
}

namespace VistaDB.DDA
{
    using VistaDB.Provider;

    /// <summary>Reports the progress of a long file operation, in percent.</summary>
    public delegate void OperationCallbackDelegate(int percent);

    /// <summary>The entry point of direct data access, which works on database files.</summary>
    public static class VistaDBEngine
    {
        public static DirectDataAccessFactory Connections { get; } = new();
    }

    public sealed class DirectDataAccessFactory
    {
        internal DirectDataAccessFactory() { }

        public DirectDataAccess OpenDDA() => new();
    }

    /// <summary>File operations of the engine; with no engine here, each one throws.</summary>
    public sealed class DirectDataAccess : IDisposable
    {
        internal DirectDataAccess() { }

        public void Dispose() { }

        /// <summary>Compacts a database file, optionally keeping a backup of it.</summary>
        public void PackDatabase(string fileName, string? encryptionKey, bool backup, OperationCallbackDelegate callback) =>
            throw new InvalidOperationException(VistaDBConnection.NoServer);
    }
}
