/*
 * Shows one connection-editing panel at a time, chosen by engine type, and exposes that panel's
 * model ConnInfo as Info. Each panel is built lazily on first selection and then reused, and
 * several engine types share one panel. SelectEngine is the central step: it swaps the panel,
 * works out whether the process bitness suits the engine, sets HasEngine, prefills the panel and
 * rebuilds the favourites menu. Assigning Info selects the engine from the value's Type and then
 * populates the panel. As IConnectionControl it serves ConnectionFavoriteViewModel, which calls
 * Load and ReloadFavorites.
 */
using FullConvert.Views.Connections;
using Meta;
using System;
using Util.Extensions;
using static Util.Helper;

namespace FullConvert.ViewModels.Connections
{
    public class ConnectionControlViewModel : NotifyingModel, IConnectionControl
    {
        /// <summary>
        /// Each Lazy builds its view the first time Value is read and returns that same instance
        /// afterwards. Switching away from an engine and back therefore shows the earlier panel
        /// object, not a new one.
        /// </summary>
        private readonly Lazy<BaseConnectionControlView> notImplemented = new(() => new NotImplementedConnectionControl());
        private readonly Lazy<BaseConnectionControlView> access = new(() => new AccessConnectionControl());
        private readonly Lazy<BaseConnectionControlView> advantage = new(() => new AdvantageConnectionControl());
        private readonly Lazy<BaseConnectionControlView> csv = new(() => new CsvConnectionControl());
        private readonly Lazy<BaseConnectionControlView> db2 = new(() => new Db2ConnectionControl());
        private readonly Lazy<BaseConnectionControlView> excel = new(() => new ExcelConnectionControl());
        private readonly Lazy<BaseConnectionControlView> firebird = new(() => new FirebirdConnectionControl());
        private readonly Lazy<BaseConnectionControlView> json = new(() => new JsonConnectionControl());
        private readonly Lazy<BaseConnectionControlView> odbc = new(() => new OdbcConnectionControl());
        private readonly Lazy<BaseConnectionControlView> oracle = new(() => new OracleConnectionControl());
        private readonly Lazy<BaseConnectionControlView> postgres = new(() => new PostgresConnectionControl());
        private readonly Lazy<BaseConnectionControlView> parquet = new(() => new ParquetConnectionControl());
        private readonly Lazy<BaseConnectionControlView> relational = new(() => new RelationalConnectionControl());
        private readonly Lazy<BaseConnectionControlView> siard = new(() => new SiardConnectionControl());
        private readonly Lazy<BaseConnectionControlView> sqlAzure = new(() => new SqlAzureConnectionControl());
        private readonly Lazy<BaseConnectionControlView> sqlce = new(() => new SqlCompactConnectionControl());
        private readonly Lazy<BaseConnectionControlView> sqlite = new(() => new SqliteConnectionControl());
        private readonly Lazy<BaseConnectionControlView> sqlServer = new(() => new SqlServerConnectionControl());
        /// <summary>
        /// These fields keep their concrete view types, and the folder panel is the one whose Model
        /// gets per-engine settings in SelectEngine.
        /// </summary>
        private readonly Lazy<FolderConnectionControl> folder = new(() => new FolderConnectionControl());
        private readonly Lazy<LocalDbConnectionControl> localdb = new(() => new LocalDbConnectionControl());
        private readonly Lazy<SybaseAsaConnectionControl> sybaseAsa = new(() => new SybaseAsaConnectionControl());
        private readonly Lazy<VirtualConnectionControl> virt = new(() => new VirtualConnectionControl());
        private readonly Lazy<VistaDbConnectionControl> vistadb = new(() => new VistaDbConnectionControl());
        
        /// <summary>
        /// Rebuilt in place by ReloadFavorites, so a bound menu sees a clear followed by adds
        /// rather than a new collection.
        /// </summary>
        public ObservableList<ConnectionFavoriteViewModel> Favorites { get; } = new ObservableList<ConnectionFavoriteViewModel>();

        public ConnectionControlViewModel()
        {
        }

        private BaseConnectionControlView whatToShow;

        public BaseConnectionControlView WhatToShow
        {
            get => whatToShow;
            set
            {
                if (Equals(whatToShow, value))
                    return;
                whatToShow = value;
                // Info is read from the shown panel's model, so a panel swap also changes Info.
                NotifyPropertyChanged(PropertyChangedArgsCache.Info);
                NotifyPropertyChanged(PropertyChangedArgsCache.WhatToShow);
            }
        }

        /// <summary>
        /// Requires SelectEngine to have run, because WhatToShow is null until then.
        /// </summary>
        public void Load(ConnInfo info) => WhatToShow.Model.Populate(info);

        public ConnInfo Info
        {
            // Null until an engine has been selected.
            get => WhatToShow?.Model.Info;
            set
            {
                if (Info == value)
                    return;

                // The panel is filled from value.Clone(), with a new ConnInfo as the fallback when
                // Clone returns null.
                ConnInfo val = value.Clone() ?? new ConnInfo();

                // The engine must be selected before Populate. Otherwise the values would go to
                // the previous panel, and SelectEngine's Prefill would then run after them.
                SelectEngine(val.Type);
                WhatToShow.Model.Populate(val);
                NotifyPropertyChanged(PropertyChangedArgsCache.Info);
            }
        }

        private bool hasEngine;

        public bool HasEngine
        {
            get => hasEngine;
            set
            {
                if (hasEngine == value)
                    return;
                hasEngine = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.HasEngine);
            }
        }


        private string caption;

        public string Caption
        {
            get => caption;
            set
            {
                if (string.Equals(caption, value, StringComparison.Ordinal))
                    return;
                caption = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Caption);
            }
        }

        /// <summary>
        /// Used to select an engine for editing a database and is responsible
        /// for displaying the correct panel for the selected engine
        /// </summary>
        public void SelectEngine(EngineType engine)
        {
            // Several engines share a panel. For example, Redshift and Cockroach both show the
            // postgres panel, and Mysql and TeradataSql both show the relational one. Any type not
            // listed, EngineType.Unknown included, falls to the not-implemented panel.
            switch (engine)
            {
                case EngineType.Access:
                    WhatToShow = access.Value;
                    break;
                case EngineType.Advantage:
                    WhatToShow = advantage.Value;
                    break;
                case EngineType.CSV:
                    WhatToShow = csv.Value;
                    break;
                case EngineType.DB2Luw:
                case EngineType.OLEDB:
                case EngineType.Ansi:
                    WhatToShow = db2.Value;
                    break;
                case EngineType.Postgres:
                case EngineType.RedShift:
                case EngineType.CockroachDB:
                    WhatToShow = postgres.Value;
                    break;
                case EngineType.Firebird:
                case EngineType.FoxPro:
                case EngineType.MySQL:
                case EngineType.MySqlClient:
                case EngineType.MariaDB:
                case EngineType.MariadbClient:
                case EngineType.Optane:
                case EngineType.NuoDb:
                case EngineType.Synapse:
                case EngineType.Teradata:
                    WhatToShow = relational.Value;
                    break;
                case EngineType.Parquet:
                    WhatToShow = parquet.Value;
                    break;
                case EngineType.Text:
                case EngineType.Fixed:
                case EngineType.SapNw:
                    WhatToShow = folder.Value;
                    // Text, Fixed and SapNw share one folder panel, so it is reconfigured on every
                    // selection. The panel is told its engine, and set membership decides whether
                    // authentication and a charset override are offered.
                    folder.Value.Model.Engine = engine;
                    folder.Value.Model.SupportsAuthentication = EngineTypeExtensions.SupportAuthenticationEngines.Contains(engine);
                    folder.Value.Model.CanSpecifyCharset = EngineTypeExtensions.SupportCharsetOverridingEngines.Contains(engine);
                    break;
                case EngineType.Excel:
                    WhatToShow = excel.Value;
                    break;
                case EngineType.Json:
                    WhatToShow = json.Value;
                    break;
                case EngineType.ODBC:
                case EngineType.DBF:
                case EngineType.DataLake:
                case EngineType.OslOleDb:
                case EngineType.A2A:
                    WhatToShow = odbc.Value;
                    break;
                case EngineType.Firebird3:
                case EngineType.Interbase:
                    WhatToShow = firebird.Value;
                    break;
                case EngineType.LocalDb:
                    WhatToShow = localdb.Value;
                    break;
                case EngineType.Oracle:
                    WhatToShow = oracle.Value;
                    break;
                case EngineType.Siard:
                    WhatToShow = siard.Value;
                    // The SIARD panel's model is given its engine explicitly here, because Prefill
                    // below is not relied on for that.
                    siard.Value.Model.Engine = EngineType.Siard;
                    break;
                case EngineType.SybaseAsa:
                case EngineType.SybaseAse:
                    WhatToShow = sybaseAsa.Value;
                    break;
                case EngineType.SqlAzure:
                    WhatToShow = sqlAzure.Value;
                    break;
                case EngineType.SQLCE:
                    WhatToShow = sqlce.Value;
                    break;
                case EngineType.SQLite:
                    WhatToShow = sqlite.Value;
                    break;
                case EngineType.SQLServer:
                    WhatToShow = sqlServer.Value;
                    break;
                case EngineType.VistaDB:
                    WhatToShow = vistadb.Value;
                    break;                
                case EngineType.VirtualSeeding:
                    WhatToShow = virt.Value;
                    break;
                default:
                    WhatToShow = notImplemented.Value;
                    break;
            }

            // IsX64 comes from the statically imported Helper (a process that is not 64-bit is x86). For example, a 32-bit
            // process with an engine limited to x64 sets the first flag, which makes
            // CanShowConnection false.
            IsX86AndEngineLimitedToX64 = !IsX64 && engine.IsLimitedToX64();
            IsX64AndEngineLimitedToX86 = IsX64 && engine.IsLimitedToX86();

            // HasEngine is false both for None and for any engine that landed on the
            // not-implemented panel.
            HasEngine = engine != EngineType.Unknown && WhatToShow != notImplemented.Value;
            // Prefill runs after the panel is chosen, so it acts on the new panel's model.
            WhatToShow?.Model.Prefill(engine);

            // The menu always follows the selected engine, because favourites are stored per
            // engine type.
            ReloadFavorites(engine);
        }

        public void ReloadFavorites(EngineType engine)
        {
            // Clearing first means a failed lookup leaves only the three fixed entries added at
            // the end.
            Favorites.Clear();

            try
            {
                foreach (var favorite in ConnectionStore.GetConnectionNames(engine))
                {
                    // A single bad name is logged and skipped, so the other favourites still
                    // appear.
                    try
                    {
                        var favoriteItem = new ConnectionFavoriteViewModel(favorite, this) {Icon = StringResources.GetString(-1029248022)};
                        Favorites.Add(favoriteItem);
                    }
                    catch (Exception e)
                    {
                        e.DebugLog(null, StringResources.GetString(-1029268909));
                    }
                }
            }
            catch (Exception e)
            {
                e.DebugLog(null, StringResources.GetString(-1029268909));
                // nothing we can do - just don't add any saved connections to the collection
            }

            // Three fixed entries always follow the saved names. With two saved names the menu has
            // five entries, and with none it has three. The Saved entry is Invalid, so clicking it
            // does nothing.
            Favorites.Add(new ConnectionFavoriteViewModel("Saved", this) { Type = ConnectionFavoriteMenuItemType.Invalid});
            Favorites.Add(new ConnectionFavoriteViewModel("Save", this) { Icon = StringResources.GetString(-1029263797), Type = ConnectionFavoriteMenuItemType.Save});
            Favorites.Add(new ConnectionFavoriteViewModel("Remove", this) { Icon = StringResources.GetString(-1029268859), Type = ConnectionFavoriteMenuItemType.Remove});
        }

        private bool isx86AndEngineLimitedToX64;
        public bool IsX86AndEngineLimitedToX64
        {
            get => isx86AndEngineLimitedToX64;
            set
            {
                if (isx86AndEngineLimitedToX64 == value)
                    return;
                isx86AndEngineLimitedToX64 = value;
                // CanShowConnection is computed from both flags, so its change is announced with
                // either one.
                NotifyPropertyChanged(PropertyChangedArgsCache.CanShowConnection);
                NotifyPropertyChanged(PropertyChangedArgsCache.IsX86AndEngineLimitedToX64);
            }
        }

        private bool isX64AndEngineLimitedToX86;
        public bool IsX64AndEngineLimitedToX86
        {
            get => isX64AndEngineLimitedToX86;
            set
            {
                if (isX64AndEngineLimitedToX86 == value)
                    return;
                isX64AndEngineLimitedToX86 = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.CanShowConnection);
                NotifyPropertyChanged(PropertyChangedArgsCache.IsX64AndEngineLimitedToX86);
            }
        }

        /// <summary>
        /// True only when neither bitness mismatch applies.
        /// </summary>
        public bool CanShowConnection => !IsX64AndEngineLimitedToX86 && !IsX86AndEngineLimitedToX64;

    }
}
