/*
 * Edits how one source table maps onto a target table and keeps a set of derived UI flags in step
 * with those edits. The constructor copies state from the ProjectTableViewModel and its Caller,
 * then blocks while InitializeAsync loads the mapping through RebuildAsync and wires the reactive
 * subscriptions. Edits stay in this object's properties until ApplyToTable writes them to both
 * TableModel and Table. Changes to table creation or target name are applied at once and the
 * mapping is rebuilt. CheckValidity sets ErrorText and MappingValid, and ColumnsView is a
 * filtered, ordinal-sorted projection of the Columns cache.
 */
using System.Reactive.Linq;
using System.Windows.Media;

using DynamicData;
using DynamicData.Binding;

using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Meta.Model;

using ReactiveUI;

using ReplicationEngine;
using ReplicationEngine.Options;

using Util;
using Util.Extensions;

namespace FullConvert.ViewModels;

using DataCopying = ReplicationEngine.Options.DataCopying;
using TableCreation = ReplicationEngine.Options.TableCreation;


/// <summary>
/// Every setter returns early when the value is unchanged, so no notification is raised; this stops
/// subscriptions that set the property they observe, such as the one on DataCopying, from looping.
/// </summary>
public class TableMappingViewModel : NotifyingModel
{
    /// <summary>
    /// Target of the Bind step in InitializeAsync; views read it through ColumnsView.
    /// </summary>
    private ObservableCollectionExtended<CustomizedColumnViewModel> _columnsView = [];
    /// <summary>
    /// Starts on Columns, so the first EditorSection emission shows the column editor.
    /// </summary>
    private EditorSectionType _editorSection = EditorSectionType.Columns;


    public TableMappingViewModel (ProjectTableViewModel table)
    {
        TableModel = table;
        Table = table.Table;
        Caller = table.Caller;
        IsSourceRelational = Caller.SourceDatabase.IsRelational;
        Name = TableModel.Name;
        ManuallyMapped = TableModel.ManuallyMapped;
        Selected = TableModel.Selected;
        // Target table choices, sorted by name.
        TargetTables = Caller.TargetDatabase.TableNames
                             .OrderBy (static x => x.Name).ToArray();
        // Data type names known for the target engine type, sorted alphabetically for the type
        // picker.
        TargetDataTypes = Meta.DatabaseTypes.Get (Caller.TargetDatabase.Engine.Type)
                              .Select (static d => d.Name)
                              .OrderBy (static x => x)
                              .ToArray();
        // Blocks until the first rebuild and all subscriptions are in place, so the caller gets a
        // fully loaded editor.
        InitializeAsync().RunAndWait();
    }


    public IViewModel Caller { get; }


    public TableReplicationConfig Table { get; }


    public ProjectTableViewModel TableModel { get; }


    private async Task InitializeAsync()
    {
        // Runs first so that the properties hold the stored configuration before the subscriptions
        // below emit their initial values.
        await SetupTableCreationAndDataCopying (false);

        this.WhenAnyValue (x => x.DataCopying)
            .Subscribe (SetupDataCopyingSideEffects);
        // AddKeyColumn, ClearKey and UseDefaultKey always assign a new array, so each key change
        // reaches UpdateKeyText.
        this.WhenAnyValue (x => x.TableModel.SourceComparisonKeyColumns)
            .Subscribe (UpdateKeyText);
        // AddKeyColumn resets NewKeyColumn to empty, which emits again; AddKeyColumn returns early
        // on that empty value.
        this.WhenValueChanged (x => x.NewKeyColumn)
            .Subscribe (AddKeyColumn);
        this.WhenAnyValue (x => x.SourceWhereClause, x => x.TargetWhereClause, x => x.UsingSameWhereClause,
                           (source, target, _) => HasCustomWhere (source, target))
            .Subscribe (SetUsingCustomWhere);
        this.WhenAnyValue (x => x.ManuallyMapped, x => x.TableCreation,
                           static (isManual, tableCreation) => new ValuePair<bool, TableCreation> (isManual, tableCreation))
            .Subscribe (UpdateManualMappingEditability);
        this.WhenAnyValue (x => x.EditorSection)
            .Subscribe (OnEditorSectionChanged);
        this.WhenAnyValue (x => x.Selected)
            .Subscribe (OnSelectedChanged);
        // Skip(1) drops the emission of the loaded value, so only later changes write back to
        // Table and rebuild.
        this.WhenValueChanged (x => x.TableCreation)
            .Skip (1)
            .Subscribe (OnTableCreationChanged);
        // Skip(1) for the same reason: only a changed target name re-applies and rebuilds.
        this.WhenValueChanged (x => x.TargetName)
            .Skip (1)
            .Subscribe (OnTargetNameChanged);

        // The predicate is rebuilt on each FilterText change and the rows are sorted by the
        // Ordinal that ReloadColumns assigns. DisposeMany disposes items that leave the cache, for
        // example on Columns.Clear, and every change set refreshes HasFilteredColumns.
        Columns.Connect()
               .Filter (this.WhenAnyValue (x => x.FilterText).Select (CreatePredicate))
               .Sort (SortExpressionComparer<CustomizedColumnViewModel>.Ascending (static col => col.Ordinal))
               .Bind (ColumnsView)
               .DisposeMany()
               .Subscribe (UpdateHasFilteredColumns);
    }


    /// <summary>
    /// Re-derives the mapping on Table and copies the result into the editor properties. Setting
    /// TargetName here fires OnTargetNameChanged only when the name differs, and the equality guard
    /// ends that second rebuild.
    /// </summary>
    private async Task RebuildAsync()
    {
        // Looked up by the target name configured before MapToTarget runs.
        var targetMetaTable = Caller.TargetDatabase.FindTable(Table.TargetName);
        // Only for an existing target whose columns were not yet fetched: the metadata for this
        // table is rebuilt first, so that the target columns are known during mapping.
        if (Table.TableCreation == TableCreation.ExpectExisting)
            if (targetMetaTable is not null && !targetMetaTable.ColumnsFetched)
                await Caller.RebuildMetadataAsync([Table.Name], false, true);
        Table.MapToTarget (Caller.ProjectType, Caller.ProjectOptions, Caller.SourceDatabase, Caller.TargetDatabase,
                          new ()
                          {
                              StoreResults = false, IsTrial = AppState.IsRunning()
                          });
        var otherTables = Caller.Project.GetTables()
                                .ToArray();
        // Given every table in the project, not only this one.
        Table.ApplyForeignKeyTypes (otherTables);

        TargetName              = Table.TargetName;
        TargetMetaTable         = targetMetaTable;
        // Empty when the target table does not exist.
        TargetColumnNames       = TargetMetaTable?.ColumnNames ?? [];
        SourceWhereClause       = Table.SourceWhereClause;
        TargetWhereClause       = Table.TargetWhereClause;
        // A null comparison key falls back to the table option keys.
        TableModel.SourceComparisonKeyColumns = Table.GetComparisonKey() ?? Table.GetTableOptions().Keys;
        CreateIndexes       = Table.CreateIndexes;
        CreateForeignKeys   = Table.CreateForeignKeys;
        TableCreation       = Table.TableCreation;
        DataCopying         = Table.DataCopying;
        // True when both clauses are equal, including when both are null.
        UsingSameWhereClause = Table.SourceWhereClause == Table.TargetWhereClause;
        UsingCustomComparisonKey = Table.UsingCustomComparisonKey;
        // Compare and sync projects always show key editing; conversion projects show it only for
        // Delta copying.
        IsKeyEditVisible = !IsConversionProject || DataCopying == DataCopying.Delta;
        
        // Columns must be reloaded before CheckValidity, which reads them.
        ReloadColumns();
        CheckValidity();
    }
    
    public void Apply()
    {
        // Recomputed first so that the ErrorText copied to TableModel is current; the mapping is
        // applied whether or not it is valid.
        CheckValidity();
        ApplyToTable();
        Caller.HideMapping();
    }
    
    /// <summary>
    /// Pushes the edits into TableModel (the list state) and Table (the configuration).
    /// PartiallySelectedColumns is true when any column is deselected. A deselected table is always
    /// marked valid and has no error text.
    /// </summary>
    private void ApplyToTable()
    {
        TableModel.Selected = Selected;
        TableModel.ManuallyMapped = ManuallyMapped;
        TableModel.TargetName = TargetName;
        TableModel.PartiallySelectedColumns = Columns.Items.Any(static x => !x.Selected);
        TableModel.UsingCustomWhere = UsingCustomWhere;
        TableModel.UsingCustomComparisonKey = UsingCustomComparisonKey;
        
        if (Selected)
        {
            TableModel.ErrorText = ErrorText;
            TableModel.MappingValid = ErrorText.IsNullOrWhiteSpace();
        }
        else
        {
            TableModel.ErrorText = null;
            TableModel.MappingValid = true;
        }
        
        Table.TargetName = TargetName;
        Table.ManuallyMapped = ManuallyMapped;
        Table.UsingCustomComparisonKey = UsingCustomComparisonKey;
        Table.SetComparisonKey(TableModel.SourceComparisonKeyColumns);
        Table.SourceWhereClause = SourceWhereClause;
        // With the same-clause option, the target receives the source clause and its own text is
        // ignored.
        Table.TargetWhereClause = UsingSameWhereClause? SourceWhereClause : TargetWhereClause;
        
        // For automatic mappings, Table keeps the creation, copying, index and foreign key
        // settings it already had.
        if (ManuallyMapped)
        {
            Table.TableCreation = TableCreation;
            Table.DataCopying = DataCopying;
            Table.CreateIndexes = CreateIndexes;
            Table.CreateForeignKeys = CreateForeignKeys;
        }

        // Each column writes its own edits back.
        foreach (var col in Columns.Items)
            col.Apply();
    }


    /// <summary>
    /// Keyed by column name, so AddOrUpdate with a repeated name replaces the earlier entry.
    /// </summary>
    public SourceCache<CustomizedColumnViewModel, string> Columns { get; } = new (static col => col.Name);

    /// <summary>
    /// Target table metadata, or null when the target table is not found.
    /// </summary>
    public Table? TargetMetaTable
    {
        get;
        set
		{
			if (Equals (field, value)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.TargetMetaTable);
		}
	}
	
	/// <summary>
	/// Also notifies TargetNameText so the bound text follows the parsed name.
	/// </summary>
	public QualifiedName? TargetName
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.TargetNameText);
			NotifyPropertyChanged (PropertyChangedArgsCache.TargetName);
		}
	}

	/// <summary>
	/// Only the Recreate mode parses typed text, using the target engine delimiters; a null value
	/// is parsed as an empty string. In other modes TargetName is left alone, and the notification
	/// makes the binding re-read the getter, which restores the current name.
	/// </summary>
	public string? TargetNameText
	{
	    get => TargetName?.ToString();
	    set
	    {
	        if (string.Equals (TargetNameText, value, StringComparison.Ordinal)) return;
	        
	        if (Table.TableCreation == TableCreation.Recreate)
            {
                QualifiedName? name = QualifiedName.Parse (value ?? string.Empty, Caller.TargetDatabase.Engine.OpeningDelimiter, Caller.TargetDatabase.Engine.ClosingDelimiter);
                TargetName = name;
            }
            
	        NotifyPropertyChanged (PropertyChangedArgsCache.TargetNameText);
	    }
	}

	
	public TableCreation TableCreation
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.TableCreation);
		}
	}

	/// <summary>
	/// True for ExpectExisting or for any Synchronize project. It turns off index and foreign key
	/// creation and skips the MySQL row size check.
	/// </summary>
	public bool IsMatchingExisting
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.IsMatchingExisting);
		}
	}

	public DataCopying DataCopying
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.DataCopying);
		}
	}

	public bool CreateIndexes
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.CreateIndexes);
		}
	}

	public bool CreateForeignKeys
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.CreateForeignKeys);
		}
	}

	public ObservableCollectionExtended<CustomizedColumnViewModel> ColumnsView
	{
		get => _columnsView;
		set
		{
			if (Equals (_columnsView, value)) return;
			_columnsView = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.ColumnsView);
		}
	}

	/// <summary>
	/// Column names not yet in the key. Equals compares array references, so every rebuild
	/// notifies.
	/// </summary>
	public string[] AvailableKeyColumnNames
	{
		get;
		set
		{
			if (Equals (field, value)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.AvailableKeyColumnNames);
		}
	}
	
	public string[] TargetColumnNames
	{
		get;
		set
		{
			if (Equals (field, value)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.TargetColumnNames);
		}
	}
	
	public string[] TargetDataTypes
	{
		get;
		set
		{
			if (Equals (field, value)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.TargetDataTypes);
		}
	}

	public bool HasAvailableKeyColumnNames
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.HasAvailableKeyColumnNames);
		}
	}

	/// <summary>
	/// Picker value; a non-empty value is appended to the key by AddKeyColumn.
	/// </summary>
	public string NewKeyColumn
	{
		get;
		set
		{
			if (string.Equals (field, value, StringComparison.Ordinal)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.NewKeyColumn);
		}
	}


	/// <summary>
	/// Builds the full list before clearing, so the cache sees one Clear and one batch add. Each
	/// Ordinal is the column's position in Table.GetColumns order (0, 1, 2 and so on), which fixes
	/// the display order.
	/// </summary>
	private void ReloadColumns()
	{
		List<CustomizedColumnViewModel> columns = [];
		foreach (var col in Table.GetColumns())
		{
			var vm = new CustomizedColumnViewModel (this, col, columns.Count);
			vm.LoadExistingColumnData (vm.TargetName);
			columns.Add (vm);
		}

		Columns.Clear();
		Columns.AddOrUpdate (columns);
	}

    /// <summary>
    /// Set by ShowColumns with an order-sensitive compare: a key of [B, A] counts as custom against
    /// default keys of [A, B].
    /// </summary>
    public bool UsingCustomComparisonKey
    {
        get;
        set
        {
            if (field == value) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.UsingCustomComparisonKey);
        }
    }

    /// <summary>
    /// Holds the uniqueness failure message; it is cleared on success.
    /// </summary>
    public string KeyMappingErrorText
	{
		get;
		set
		{
			if (string.Equals (field, value, StringComparison.Ordinal)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.KeyMappingErrorText);
		}
	}

	public Task UseThisKeyWithCheck() => UseThisKey (true);
	public Task UseThisKeyWithoutCheck() => UseThisKey (false);

    /// <summary>
    /// Without the check, the key is accepted as is. With the check, the source is connected if
    /// needed, each key name is resolved to a source column in key order, and uniqueness is tested
    /// before disconnecting. On success the view returns to the column editor; on failure it stays
    /// on the key editor with the message shown. Waiting.Done runs in finally, so the busy
    /// indicator closes even if a step throws.
    /// </summary>
    public async Task UseThisKey (bool checkUniquenes)
    {
        try
        {
            ResultTuple uniquness = ResultTuple.Success;
            if (checkUniquenes)
            {
                Waiting.Start (Texts.RunningSourceUniquenessCheckMessage);
                var db = Caller.SourceDatabase;
                if (db.Connected == false)
                    db.Connect();
                
                try
                {
                    var metaTable = db.FindTable (Table.Name)!;

                    TableColumn[] columns = TableModel.SourceComparisonKeyColumns.Select (name => metaTable.FindColumn (name))
                                                      .ToArray()!;
                    uniquness = await db.CheckUniquenessAsync (Table.Name, columns);
                }
                finally
                {
                    db.Disconnect();
                }
            }
        
            if (uniquness.Ok)
            {
                KeyMappingErrorText = null;
                ShowColumns();
            }
            else
                KeyMappingErrorText = uniquness.ErrorMessage;
        }
        finally { Waiting.Done(); }
    }
    
    /// <summary>
    /// Restores the table option keys; ShowColumns then finds the key equal to the default, so
    /// UsingCustomComparisonKey becomes false.
    /// </summary>
    public void UseDefaultKey()
    {
        TableModel.SourceComparisonKeyColumns = Table.GetTableOptions().Keys;
        RebuildAvailableKeyColumns();
        ShowColumns();
    }
    
    /// <summary>
    /// Leaves the view on the key editor and does not re-run CheckValidity.
    /// </summary>
    public void ClearKey()
    {
        TableModel.SourceComparisonKeyColumns = [];
        RebuildAvailableKeyColumns();
    }

    /// <summary>
    /// Keeps the order of the cache items. Example: columns A, B, C with key [B] give [A, C].
    /// </summary>
    private void RebuildAvailableKeyColumns()
    {
        AvailableKeyColumnNames = Columns.Items
                                         .Select (static col => col.Name)
                                         .Except (TableModel.SourceComparisonKeyColumns)
                                         .ToArray();
    }
    
    /// <summary>
    /// Marks key columns and selects them, but never deselects a column. Each column is then
    /// rebuilt for the project type before the view switches to the column editor.
    /// </summary>
    public void ShowColumns()
    {
        UsingCustomComparisonKey = !TableModel.SourceComparisonKeyColumns.SequenceEqual (Table.GetTableOptions().Keys);
        
        foreach (var col in Columns.Items)
        {
            // The column is in the key
            col.InKey = TableModel.SourceComparisonKeyColumns.Contains (col.Name);
                
            // Select the column if it is in the key
            col.Selected = col.Selected || col.InKey;
            
            // Make sure the target column is selectable
            col.Rebuild(IsConversionProject);
            col.ReloadTargetAttributes();
        }
        ShowColumnEditor();
    }
    
    public bool HasSourceKey
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.HasSourceKey);
		}
	}

	public string KeyText
	{
		get;
		set
		{
			if (string.Equals (field, value, StringComparison.Ordinal)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.KeyText);
		}
	}

	public string FilterText
	{
		get;
		set
		{
			if (string.Equals (field, value, StringComparison.Ordinal)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.FilterText);
		}
	}
	
	/// <summary>
	/// A null or whitespace filter matches every column.
	/// </summary>
	private static Func<CustomizedColumnViewModel, bool> CreatePredicate (string filter)
	    => col => filter.IsNullOrWhiteSpace() || col.Name.ContainsSimple (filter);

	public void SelectNone()
	{
	    // Conversion projects deselect every column; other projects leave key columns selected.
	    var columns = IsConversionProject ? Columns.Items : Columns.Items.Where (static x => !x.InKey);
		foreach (var col in columns)
			col.Selected = false;
	}

	public void SelectAll()
	{
		foreach (var col in Columns.Items)
			col.Selected = true;
	}

	/// <summary>
	/// Only the rows that pass the filter are flipped. The filter is cleared afterwards; clearing
	/// it first would flip every column.
	/// </summary>
	public void ToggleListed()
	{
		foreach (var col in ColumnsView)
			col.Selected = !col.Selected;
		FilterText = string.Empty;
	}

	public bool ManuallyMapped
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.ManuallyMapped);
		}
	}

	public bool IsManuallyMappedInPlaceEditable
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.IsManuallyMappedInPlaceEditable);
		}
	}

	public bool IsManuallyMappedTargetColumnSelectableOnly
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.IsManuallyMappedTargetColumnSelectableOnly);
		}
	}
    /// <summary>
    /// When true, the chosen TableCreation and all pending edits are written to Table before the
    /// rebuild, so the rebuild uses them; when false, the stored configuration is read. Delta needs
    /// an existing target. Example: a Convert project in Recreate mode with Delta copying is not
    /// matching an existing table, so DataCopying falls back to Everything.
    /// </summary>
    private async Task SetupTableCreationAndDataCopying (bool setTableCreation)
    {
        if (setTableCreation)
        {
            Table.TableCreation = TableCreation;
            ApplyToTable();
        }

        await RebuildAsync();
        IsMatchingExisting    = Table.TableCreation == TableCreation.ExpectExisting || Caller.ProjectType == ReplicationProjectType.Replication;
        var canCreateIndexesAndFKs = !IsMatchingExisting;
        CreateIndexes       = Table.CreateIndexes     && canCreateIndexesAndFKs;
        CreateForeignKeys   = Table.CreateForeignKeys && canCreateIndexesAndFKs;
        if (canCreateIndexesAndFKs && DataCopying == DataCopying.Delta)
            DataCopying = DataCopying.Everything;
    }
    /// <summary>
    /// Delta and Append force ExpectExisting, and that change then runs OnTableCreationChanged.
    /// Table creation is read-only in every copying mode except Delta.
    /// </summary>
    private void SetupDataCopyingSideEffects (DataCopying copying)
    {
        if (DataCopying == DataCopying.Delta)
        {
            TableCreation = TableCreation.ExpectExisting;
            DataCopying = DataCopying.Delta;
        }
        if (DataCopying == DataCopying.Append)
        {
            TableCreation = TableCreation.ExpectExisting;
            DataCopying = DataCopying.Append;
        }

        IsTableCreationReadonly = DataCopying != DataCopying.Delta;
        IsKeyEditVisible = !IsConversionProject || DataCopying == DataCopying.Delta;
    }

    private void UpdateKeyText (string[] columns)
    {
        // A null or empty key gives HasSourceKey false; null also gives an empty KeyText.
        HasSourceKey = columns is not null && ArrayHelpers.HasItems (columns);
        KeyText = columns is not null ? string.Join (StringResources.GetString (-1029244018), columns) : string.Empty;
    }

    /// <summary>
    /// Adds to the end of the key and ignores duplicates. Example: key [A] plus B gives [A, B];
    /// adding A again leaves it unchanged, but the picker is still cleared and validity re-checked.
    /// </summary>
    private void AddKeyColumn (string keyColumn)
    {
        if (string.IsNullOrEmpty (keyColumn)) return;

        if (!TableModel.SourceComparisonKeyColumns.Contains (keyColumn))
            TableModel.SourceComparisonKeyColumns = TableModel.SourceComparisonKeyColumns.Append (keyColumn).ToArray();

        RebuildAvailableKeyColumns();
        NewKeyColumn = string.Empty;
        CheckValidity();
    }

    /// <summary>
    /// With the same-clause option only the source clause counts, because Apply copies it to the
    /// target.
    /// </summary>
    private bool HasCustomWhere (string source, string target)
        => UsingSameWhereClause ? source.HasContent() : source.HasContent() || target.HasContent();

    private void SetUsingCustomWhere (bool usingCustomWhere) => UsingCustomWhere = usingCustomWhere;

    /// <summary>
    /// For Convert, in-place editing needs manual mode with Recreate, and target-column selection
    /// needs manual mode with ExpectExisting. For Synchronize there is never in-place editing, and
    /// target columns are selectable whenever the mapping is manual. Any other project type throws
    /// ArgumentException.
    /// </summary>
    private void UpdateManualMappingEditability (ValuePair<bool, TableCreation> mapping)
    {
        switch (TableModel.ProjectType)
        {
            case ReplicationProjectType.Conversion:
                IsManuallyMappedInPlaceEditable = mapping.GetFirst() && mapping.GetSecond() == TableCreation.Recreate;
                IsManuallyMappedTargetColumnSelectableOnly = mapping.GetFirst() && mapping.GetSecond() == TableCreation.ExpectExisting;
                return;
            case ReplicationProjectType.Replication:
                IsManuallyMappedInPlaceEditable = false;
                IsManuallyMappedTargetColumnSelectableOnly = mapping.GetFirst();
                return;
            default:
                throw new ArgumentException (TableModel.ProjectType.ToString());
        }
    }

    /// <summary>
    /// At most one flag is set; Invalid sets none. The available key columns are refreshed so the
    /// key picker reflects the current columns and key.
    /// </summary>
    private void OnEditorSectionChanged (EditorSectionType section)
    {
        IsShowingColumnsEditor = section == EditorSectionType.Columns;
        IsShowingWhereEditor = section == EditorSectionType.Where;
        IsShowingKeyEditor = section == EditorSectionType.Key;
        RebuildAvailableKeyColumns();
    }

    private void OnSelectedChanged (bool selected)
    {
        TableColor = selected ? AppHelpers.GetPrimaryBrush() : AppHelpers.GetSecondaryBrush();
        CheckValidity();
    }

    /// <summary>
    /// Declared async void because Subscribe takes an Action; the rebuild finishes after the setter
    /// has returned.
    /// </summary>
    private async void OnTableCreationChanged (TableCreation tableCreation)
    {
        await SetupTableCreationAndDataCopying (true);
    }

    /// <summary>
    /// The new name and pending edits go into Table first, so the rebuild maps to the new target
    /// and does not overwrite the edits with stored values.
    /// </summary>
    private async void OnTargetNameChanged (QualifiedName? targetName)
    {
        Table.TargetName = targetName;
        ApplyToTable();
        await RebuildAsync();
    }

    private void UpdateHasFilteredColumns (IChangeSet<CustomizedColumnViewModel, string> changes)
    {
        // True only while a filter is active and at least one column matches it.
        HasFilteredColumns = FilterText.HasContent() && ColumnsView.Count > 0;
    }

    /// <summary>
    /// Resets Table to the project's creation and copying defaults; RebuildAsync then copies them
    /// into the properties.
    /// </summary>
    public async Task AutoMap()
    {
        ManuallyMapped       = false;
        Table.ManuallyMapped = false;
        Table.TableCreation  = Caller.ProjectOptions.TableCreation;
        Table.DataCopying    = Caller.ProjectOptions.DataCopying;
        await RebuildAsync();
    }
    
    /// <summary>
    /// Rebuilds first, then overwrites the editor with the project defaults. These values reach
    /// Table only on apply, though changing TableCreation already triggers a write-back through its
    /// subscription.
    /// </summary>
    public async Task UseManualMode()
    {
        ManuallyMapped       = true;
        Table.ManuallyMapped = true;
        await RebuildAsync();
        CreateIndexes = Caller.ProjectOptions.CreateIndexes;
        CreateForeignKeys = Caller.ProjectOptions.CreateForeignKeys;
        TableCreation = Caller.ProjectOptions.TableCreation;
        DataCopying = Caller.ProjectOptions.DataCopying;
    }

    public enum EditorSectionType
    {
        Invalid,
        Columns,
        Where,
        Key
    }

    public EditorSectionType EditorSection
    {
        get => _editorSection;
        set
        {
            if (_editorSection == value) return;
            _editorSection = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.EditorSection);
        }
    }

    public bool IsShowingKeyEditor
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.IsShowingKeyEditor);
		}
	}
	
	public bool IsShowingWhereEditor
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.IsShowingWhereEditor);
		}
	}

	public bool IsShowingColumnsEditor
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.IsShowingColumnsEditor);
		}
	}
	
	public void ShowColumnEditor() => EditorSection = EditorSectionType.Columns;
    public void ShowWhereEditor()  => EditorSection = EditorSectionType.Where;

    public void ShowKeyEditor()
    {
        EditorSection = EditorSectionType.Key;
    }

    public string SourceWhereClause
	{
		get;
		set
		{
			if (string.Equals (field, value, StringComparison.Ordinal)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.SourceWhereClause);
		}
	}

	public string TargetWhereClause
	{
		get;
		set
		{
			if (string.Equals (field, value, StringComparison.Ordinal)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.TargetWhereClause);
		}
	}

	public bool UsingSameWhereClause
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.UsingSameWhereClause);
		}
	}

    public bool UsingCustomWhere
    {
        get;
        set
        {
            if (field == value) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.UsingCustomWhere);
        }
    }

	/// <summary>
	/// Each selected column checks itself first. The table-level checks then run in order and stop
	/// at the first failure: target name, at least one column, valid columns, no reused target
	/// column, a key for compare and sync projects, and the MySQL row size.
	/// </summary>
	public void CheckValidity()
	{
		var columns = Columns.Items.Where (static x => x.Selected).ToArray();
		foreach (var column in columns)
			column.CheckValidity();
		
		if (TargetName is null)
		{
			InvalidateMapping (Texts.TableMappingNotSpecifiedMessage);
			return;
		}
		if (!columns.Any())
		{
			InvalidateMapping (Texts.AtLeastOneColumnMustBeSelectedMessage);
			return;
		}
		if (columns.Any (static c => !c.Valid))
		{
			InvalidateMapping (Texts.EachSelectedColumnMustHaveValidColumnMappingMessage);
			return;
		}
		// Columns with an empty target name are ignored. Example: X mapped to id and Y mapped to
		// id form one group of 2, which fails.
		if (columns.Where (static c => c.TargetName.HasContent()).GroupBy (static c => c.TargetName).Any (static g => g.Count() > 1))
		{
			InvalidateMapping (Texts.DestinationColumnCanOnlyBeUsedOnceMessage);
			return;
		}

		if (!IsConversionProject && TableModel.SourceComparisonKeyColumns.Length == 0)
		{
		    InvalidateMapping (Texts.ComparisonKeyRequiredForCompareAndSyncProjectsMessage);
		    return;
		}

		// Runs only when the target will be created on a MySQL engine. A throwaway column parses
		// each target type name, and the selected columns' precision and scale go into the row
		// size check.
		if (!IsMatchingExisting && Caller.TargetDatabase.Engine.Type.IsMySqlEngine())
		{
			var engine = EngineTypeExtensions.CreateEngine (EngineType.MySQL);
			var column = MetaAdapter.Creator.NewColumn (engine, "DefaultColumnNameDummy");
			var errorText = MySqlEngine.ValidateRowSize (columns.Select (x => new SimpleDataType (column.ParseTypeName (x.TargetDataTypeName))
			                                        {
				                                        Precision = x.TargetPrecision,
				                                        Scale = x.TargetScale
			                                        })
			                                        .ToArray());
			if (errorText.HasContent())
			{
				InvalidateMapping (errorText);
				return;
			}
		}

		MappingValid = true;
		ErrorText = null;
		ApplyToolTip = null;
	}

	/// <summary>
	/// Also sets the tooltip shown on Apply.
	/// </summary>
	private void InvalidateMapping(string messasge)
	{
		MappingValid = false;
		ErrorText = messasge;
		ApplyToolTip = Texts.ApplyToolTipFixOrDeselectFirst;
	}

	public string ErrorText
	{
		get;
		set
		{
			if (string.Equals (field, value, StringComparison.Ordinal)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.ErrorText);
		}
	}

	public string ApplyToolTip
	{
		get;
		set
		{
			if (string.Equals (field, value, StringComparison.Ordinal)) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.ApplyToolTip);
		}
	}

	private const string applyToolTip = "Fix the errors or deselect the table before continuing";

	public bool MappingValid
	{
		get;
		set
		{
			if (field == value) return;
			field = value;
			NotifyPropertyChanged (PropertyChangedArgsCache.MappingValid);
		}
	}

	/// <summary>
	/// Busy indicator shared with the caller.
	/// </summary>
	protected BusyIndicator Waiting => Caller.Waiting;

    public bool IsConversionProject => TableModel.ProjectType == ReplicationProjectType.Conversion;

    public bool IsKeyEditVisible
    {
        get;
        set
        {
            if (field == value) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.IsKeyEditVisible);
        }
    }

    public bool IsTableCreationReadonly
    {
        get;
        set
        {
            if (field == value) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.IsTableCreationReadonly);
        }
    }
    
    public QualifiedName? Name
    {
        get;
        set
        {
            if (field == value) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.Name);
        }
    }

    public bool Selected
    {
        get;
        set
        {
            if (field == value) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.Selected);
        }
    }

    public bool IsSourceRelational
    {
        get;
        set
        {
            if (field == value) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.IsSourceRelational);
        }
    }

    public QualifiedName[] TargetTables
    {
        get;
        set
        {
            if (Equals (field, value)) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.TargetTables);
        }
    }

    public bool HasFilteredColumns
    {
        get;
        set
        {
            if (field == value) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.HasFilteredColumns);
        }
    }

    /// <summary>
    /// Primary brush for a selected table, secondary brush otherwise.
    /// </summary>
    public SolidColorBrush TableColor
    {
        get;
        set
        {
            if (Equals (field, value)) return;
            field = value;
            NotifyPropertyChanged (PropertyChangedArgsCache.TableColor);
        }
    }


}
