/*
 * Lists a connected database's tables for browsing. PopulateAsync builds its own database object,
 * fetches schemas, tables and user types in the background, and then FetchDatabase fills Tables
 * with one ObjectViewModel per table. The constructor's pipeline filters that cache by FilterText,
 * sorts it by lowercased name and binds the result into TablesView. Picking an ActiveTable clears
 * Data and hides the grid until LoadData runs. Every metadata fetch connects, fetches and
 * disconnects.
 */
using DynamicData;
using DynamicData.Binding;
using ReactiveUI;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Reactive;
using System.Threading.Tasks;
using Util;
using Util.Extensions;
using System.Reactive.Linq;

namespace FullConvert.ViewModels;

public partial class DatabaseBrowserViewModel : NotifyingModel, IBrowserViewModel
{
	/// <summary>
	/// Keyed by table name, so AddOrUpdate with a name that is already present replaces the earlier
	/// entry instead of adding a second one.
	/// </summary>
	public SourceCache<ObjectViewModel, Meta.QualifiedName> Tables { get; } = new(o => o.Name);
	public ObservableCollectionExtended<ObjectViewModel> TablesView
	{
		get;
		set
		{
			if (object.Equals(field, value)) return;

			field = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.TablesView);
		}
	} = [];

	// The current filter text
	public string FilterText
	{
		get;
		set
		{
			if (string.Equals(field, value, StringComparison.Ordinal)) return;

			field = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.FilterText);
		}
	}
	
	/// <summary>
	/// A null, empty or whitespace filter keeps every table; otherwise the string form of the name
	/// must satisfy ContainsSimple against the filter.
	/// </summary>
	static Func<ObjectViewModel, bool> CreatePredicate(string filter) =>
		table => filter.IsNullOrWhiteSpace() || ($"{table.Name}").ContainsSimple(filter);

	public DataTable Data
	{
		get;
		set
		{
			if (object.Equals(field, value)) return;

			field = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.Data);
		}
	}

	/// <summary>
	/// Runs on a thread-pool thread and does nothing without an ActiveTable; any exception is only
	/// logged, so the returned task does not fault.
	/// </summary>
	public Task LoadData() => Task.Run(async () =>
	{
		if (ActiveTable is null)
		{
			return;
		}
		try
		{
			if (TryOpenFileDirectly()) return;
			await FetchTableDataAsync();
		}
		catch (Exception ex)
		{
			Helper.DebugLog(ex);
		}
	});

	bool isWaiting;
	public bool IsWaiting { get => isWaiting; set
		{
			if (isWaiting == value) return;

			isWaiting = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.ShowActiveTableDetails);
			NotifyPropertyChanged(PropertyChangedArgsCache.IsWaiting);
		}
	}
	public BusyIndicator Waiting { get; }
	public void EndWaitingTo(ReactiveObject model) => IsWaiting = false;

	public ApplicationViewModel Main { get; }
	public bool ShowActiveTableDetails => HasActiveTable && !IsWaiting;

	bool hasActiveTable;
	public bool HasActiveTable
	{
		get => hasActiveTable;
		set
		{
			if (hasActiveTable == value) return;
			
			hasActiveTable = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.ShowActiveTableDetails);
			NotifyPropertyChanged(PropertyChangedArgsCache.HasActiveTable);
		}
	}

	bool isShowingGrid;
	public bool IsShowingGrid
	{
		get => isShowingGrid;
		set
		{
			if (isShowingGrid == value) return;
			
			isShowingGrid = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.IsShowingGrid);
		}
	}

	bool isTrial;
	public bool IsTrial
	{
		get => isTrial;
		set
		{
			if (isTrial == value) return;
			
			isTrial = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.IsTrialAndTarget);
			NotifyPropertyChanged(PropertyChangedArgsCache.IsTrial);
		}
	}


	string title;
	public string Title
	{
		get => title;
		set
		{
			if (string.Equals(title, value, StringComparison.Ordinal)) return;

			title = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.Title);
		}
	}

	Meta.ConnectionSide side;
	public bool IsTarget => side == Meta.ConnectionSide.Target;
	public bool IsTrialAndTarget => IsTrial && IsTarget;

	ObjectViewModel activeTable;
	public ObjectViewModel ActiveTable
	{
		get => activeTable;
		set
		{
			if (object.Equals(activeTable, value)) return;

			activeTable = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.ActiveTable);
		}
	}

	Meta.Interfaces.IDatabase db;

	public DatabaseBrowserViewModel(ApplicationViewModel main)
	{
		Main = main;
		Waiting = new WaitingViewModel(this);

		// Skip(1) drops the value WhenAnyValue emits on subscription, so only later changes of
		// Data toggle IsShowingGrid.
		this.WhenAnyValue(x => x.Data).Skip(1).Subscribe(x =>
		{
			IsShowingGrid = x is not null;
		});

		// Any change of selection, even to null, discards the loaded Data, which through the
		// subscription above also hides the grid.
		this.WhenAnyValue(x => x.ActiveTable).Skip(1).Subscribe(x =>
		{
			HasActiveTable = x is not null;
			Data = null;
		});

		// Each FilterText change builds a new predicate that re-filters all tables; DisposeMany
		// disposes items that leave the cache, such as those removed by Tables.Clear.
		var filter = this.WhenAnyValue(x => x.FilterText).Select(CreatePredicate);
		Tables.Connect()
			.Filter(filter)
			.Sort(SortExpressionComparer<ObjectViewModel>.Ascending(x => x.Name.Lowercased()))
			.Bind(TablesView)
			.DisposeMany()
			.Subscribe();
	}

	/// <summary>
	/// Loads the active table's rows into Data through the engine's table reader (columns quoted by
	/// Expanded, as the engine's own readers do), at most PreviewRowLimit of them. The connection is
	/// closed and the wait ends whether or not the read succeeded.
	/// </summary>
	async Task FetchTableDataAsync()
	{
		const int PreviewRowLimit = 1000;
		var table = await FetchTableMetadata(ActiveTable.Name);
		if (table is null) return;
		Waiting.Start("Loading data");
		try
		{
			db.TryConnect();
			var columns = table.Columns.Select(c => c.Name).ToArray();
			using var reader = await db.GetTableReaderAsync(table.Name, columns, columns.Select(db.Expanded));
			var data = new DataTable();
			for (var i = 0; i < reader.FieldCount; i++) data.Columns.Add(reader.GetName(i), typeof(object));
			var values = new object[reader.FieldCount];
			while (data.Rows.Count < PreviewRowLimit && reader.Read())
			{
				reader.GetValues(values);
				data.Rows.Add(values);
			}
			Data = data;
		}
		finally
		{
			db.Disconnect();
			EndWaitingTo(this);
		}
	}

	bool TryOpenFileDirectly()
	{
		try
		{
			// A failure while opening is logged and reported as false, so LoadData falls back to
			// fetching the table data.
			if (ActiveTable.Name.FilePath.HasContent())
			{
				Helper.OpenFile(ActiveTable.Name.FilePath);
				return true;
			}
			return false;
		}
		catch (Exception ex)
		{
			Helper.DebugLog(ex);
			return false;
		}
	}

	void FetchDatabase()
	{
		// Notifications stay suspended until the method returns, so the view sees one reset
		// instead of one event per table.
		using var suspension = TablesView.SuspendNotifications();

		FilterText = null;
		Tables.Clear();

		var tables = db.Tables;

		foreach (var t in tables)
		{
			var categories = TableCategories(t);
			Tables.AddOrUpdate(new ObjectViewModel(t, Meta.MetadataObjectType.Table, categories));
		}
		
		Title = $"Loaded {Helper.PluralizeN(Tables.Count, "table")} from {Meta.BaseEngine.NameFromType(db.Engine.Type)} database @ {db.Description}";
	}

	/// <summary>
	/// The Columns category is always returned, even for a null table; Indexes and Constraints
	/// appear only when they have items. A foreign key tooltip puts the name, the columns, an arrow
	/// to the referenced table, and the referenced columns on separate lines.
	/// </summary>
	internal static List<CategoryViewModel> TableCategories(Meta.Model.Table table)
	{
		var result = new List<CategoryViewModel>();
		var categoryColumns = new CategoryViewModel("Columns");
		var categoryIndexes = new CategoryViewModel("Indexes");
		var categoryConstraints = new CategoryViewModel("Constraints");

		if (table is not null)
		{
			categoryColumns.AddRange([.. table.Columns.Select(c => new CategoryItemViewModel(c.Name, $"{c.DataType}"))]);
			if (table.Indexes.Length > 0)
			{
				var items = table.Indexes.Select(x => new CategoryItemViewModel(x.Name, null)
				{
					ToolTip = $"{x.Name}\n" +
					string.Join(", ", x.Columns.Select(c => c.Name)) +
					"\n"
				});

				categoryIndexes.AddRange(items);
			}

			if (table.Constraints.Any())
			{
				categoryConstraints.AddRange(table.Constraints.Select(x =>
				{
					var tooltip = x.Type != Meta.Model.ConstraintType.ForeignKey
						? $"{x.Name}\n{string.Join(", ", x.Columns)}\n"
						: $"{x.Name}\n{string.Join(", ", x.Columns)} -> {x.ForeignTableName}\n{string.Join(", ", x.ForeignColumns)}\n";
					return new CategoryItemViewModel($"{x.Name}", null)
					{
						ToolTip = tooltip
					};
				}));
			}
		}

		result.Add(categoryColumns);

		if (categoryIndexes.Count > 0)
		{
			result.Add(categoryIndexes);
		}
		if (categoryConstraints.Count > 0)
		{
			result.Add(categoryConstraints);
		}

		return result;
	}

	public void Back()
	{
		Main.ShowOverview();
	}

	/// <summary>
	/// Returns null for an unknown table, and returns the table unchanged once ColumnsFetched is
	/// set. Otherwise it fetches columns, indexes and constraints and always disconnects. A failure
	/// is only logged, so the table may come back partly filled.
	/// </summary>
	public Task<Meta.Model.Table> FetchTableMetadata(Meta.QualifiedName tableName) => Task.Run(() =>
	{
		var table = db.FindTable(tableName);
		if (table is null || table.ColumnsFetched)
		{
			return table;
		}
		Waiting.Start("Fetching columns");
		try
		{
			db.TryConnect();
			db.FetchSingleTableColumns(table, db.Info.IncludeViews);
			db.FetchSingleTableIndexes(table);
			db.FetchSingleTableConstraints(table);
		}
		catch (Exception ex)
		{
			Helper.DebugLog(ex, null);
		}
		finally
		{
			db.Disconnect();
		}
		// Runs after the finally block, so the wait ends whether or not the fetch failed.
		EndWaitingTo(this);
		return table;
	});

	/// <summary>
	/// Clears the selection and then builds a separate database object from dbIn.Info, so
	/// connecting and disconnecting here act on that object only.
	/// </summary>
	public async Task PopulateAsync(Meta.Interfaces.IDatabase dbIn, Meta.ConnectionSide sideIn)
	{
		ActiveTable = null;
		side = sideIn;
		db = MetaAdapter.Creator.NewDatabase(dbIn.Info);

		await Task.Run(() =>
		{
			Waiting.Start("Getting details");

			try
			{
				db.TryConnect();
				db.FetchSchemas();
				db.FetchTables(db.Info.IncludeViews);
				db.FetchUserDataTypes();
			}
			catch (Exception ex)
			{
				Helper.DebugLog(ex);
			}
			finally
			{
				db.Disconnect();
			}
			EndWaitingTo(this);
		});

		// The list is rebuilt even if the fetch failed, from whatever tables were loaded.
		FetchDatabase();
	}
}
