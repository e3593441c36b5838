/*
 * Holds the editable mapping of one source column onto the target table and keeps it consistent
 * with its parent TableMappingViewModel. The constructor copies state from the CustomizedColumn,
 * loads the target attributes and wires reactive subscriptions. A new target type name recomputes
 * which size fields apply, and new parent target column names refill the pick list. A selection
 * change updates the parent's partial-selection flag and validity, and a target name change pulls
 * attributes from an existing target column. Edits stay in the view model until Apply writes them
 * back to Column; CheckValidity recomputes Valid from the current edits.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Media;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using DynamicData.Binding;
using ReactiveUI;
using Util;
using Util.Extensions;


namespace FullConvert.ViewModels
{
    public class CustomizedColumnViewModel : NotifyingModel
    {
        /// <summary>
        /// Captured once from the parent's target database; BuildTargetDataTypeDescription skips
        /// parsing while it is null.
        /// </summary>
        private readonly IEngine _targetEngine;

        private bool _targetIncrementing;
        private bool _hasPrecision;
        private bool _hasScale;
        private bool _invalidSourceDataType;
        private bool _targetIsArray;
        private string _targetDefault;
        private bool _targetNotNull;
        private int _targetScale;
        private int _targetPrecision;
        private string _targetDataTypeName;
        private string _targetArrayDataTypeName;
        private string _targetDataTypeDescription;
        private string _dataTypeDescription;
        private bool _selectionEnabled;
        private string _toolTipText;
        private TableMappingViewModel _parentTable;
        private bool _valid;
        private string _name;
        private string _targetName;
        private bool _selected;
        private bool _inKey;
        /// <summary>
        /// Starts empty and is refilled in place by the subscription on the parent's target column
        /// names.
        /// </summary>
        private ObservableCollectionExtended<string> _targetColumnNamesView = [];
        
        public CustomizedColumnViewModel(TableMappingViewModel projectTable, CustomizedColumn column, int ordinal)
        {
            _targetEngine = projectTable.Caller.TargetDatabase.Engine;
            ParentTable = projectTable;
            Ordinal = ordinal;
            // Worked out before Rebuild, which reads it; a table with no comparison key columns
            // gives false.
            InKey = ParentTable.TableModel.SourceComparisonKeyColumns?.Contains(column.Name) ?? false;
            
            // Reads only InKey, so it can run before Column is assigned.
            Rebuild(projectTable.IsConversionProject);

            Column = column;
            Name = column.Name;
            Selected = column.Selected;
            
            // A column loaded unselected marks the table as partially selected right away, because
            // the Selected subscription below handles only later changes.
            if (!Selected)
            {
                ParentTable.TableModel.PartiallySelectedColumns = true;
            }
            
            try
            {
                // Execute datatype to ensure its valid
                DataTypeDescription = column.OriginalColumn?.DataType.ToString();

                ReloadTargetAttributes();
                Valid = true;
            }
            catch (Exception ex)
            {
                ex.DebugLog();
                
                Selected = false;
                Valid = false;
                InvalidSourceDataType = true;
            }

            // WhenAnyValue also emits the current value on subscribe, so the size flags are set at
            // once from the type loaded above. The type is looked up by name among the target
            // engine's types; an unknown name leaves HasPrecision, HasScale and TargetIsArray all
            // false.
            this.WhenAnyValue(p => p.TargetDataTypeName).Subscribe(_ =>
            {
                var dt = Meta.DatabaseTypes.Get(ParentTable.Caller.TargetDatabase.Engine.Type);
                var dataType = dt.FirstOrDefault(f => f.Name.EqualsSimple(TargetDataTypeName));
                
                // Precision applies to every type whose size format is not Optional. An Optional
                // type gets it only on a MySQL engine, for a Set column, when the version check
                // passes. Scale applies only to the Precision format.
                HasPrecision = dataType != null && (dataType.Format is not DataTypeSizeFormat.Optional
                    || (ParentTable.Caller.TargetDatabase.Engine.Type.IsMySqlEngine()
                        && dataType.ColumnType is ColumnType.SET_mysql && ParentTable.Caller.TargetDatabase.VersionAtLeast("base64_encode")));
                HasScale = dataType != null && dataType.Format is DataTypeSizeFormat.Precision;

                TargetIsArray = dataType?.ColumnType is ColumnType.ARRAY;
            });

            // Watches the property chain, so it fires both when ParentTable changes and when its
            // TargetColumnNames does.
            this.WhenAnyValue(p => p.ParentTable.TargetColumnNames).Subscribe(x =>
            {
                var names = ParentTable.TargetColumnNames?.ToList() ?? [];
                
                // The empty entry at index zero gives the pick list a blank choice: with parent
                // names A and B the list becomes empty, A, B, and a null name list yields only the
                // blank entry.
                names.Insert(0, string.Empty);
                
                // Clear followed by AddRange keeps the same collection instance, so the bound list
                // stays attached.
                TargetColumnNamesView.Clear();
                TargetColumnNamesView.AddRange(names);
            });
            // Runs once the initial target attributes and the name list are in place.
            CheckValidity();

            // Skip(1) drops the value emitted on subscribe, so only later toggles reach the
            // parent. The flag is true if this column or any column in the parent is unselected,
            // and the parent then rechecks its own validity.
            this.WhenAnyValue(p => p.Selected).Skip(1).Subscribe(x =>
            {
                ParentTable.TableModel.PartiallySelectedColumns = !Selected || ParentTable.Columns.Items.Any(c => !c.Selected);
                ParentTable.CheckValidity();
            });

            // Skip(1) ignores the initial value, so constructing the column never overwrites its
            // stored attributes with those of an existing target column.
            this.WhenAnyValue(p => p.TargetName).Skip(1).Subscribe(LoadExistingColumnData);
        }

        /// <summary>
        /// Selection is locked only for a comparison-key column outside a conversion project: InKey
        /// true with isConversionProject false gives SelectionEnabled false and sets the tooltip
        /// key. Any other combination enables selection and clears the tooltip.
        /// </summary>
        public void Rebuild(bool isConversionProject)
        {
            SelectionEnabled = !InKey | isConversionProject;
            ToolTipText = SelectionEnabled
                ? null
                : "CustomizedColumnViewModelKeyComparisonMustBeIncludedInOrderToBeDuplicated";
        }

        public int Ordinal { get; }


        /// <summary>
        /// Copies the stored target attributes into the editable properties, which fires the
        /// TargetDataTypeName subscription when the name changes, then rebuilds the description
        /// from the new values.
        /// </summary>
        internal void ReloadTargetAttributes()
        {
            TargetName = Column.TargetName;
            TargetDataTypeName = Column.TargetDataTypeName;
            TargetArrayDataTypeName = Column.TargetArrayDataTypeName;
            TargetPrecision = Column.TargetPrecision;
            TargetScale = Column.TargetScale;
            TargetNotNull = Column.TargetNotNull;
            TargetDefault = Column.TargetDefault;
            TargetIncrementing = Column.TargetIncrementing;

            BuildTargetDataTypeDescription();
        }
        /// <summary>
        /// The description stays null when there is no target engine, no type name, or the parsed
        /// type is unknown.
        /// </summary>
        internal void BuildTargetDataTypeDescription()
        {
            if (_targetEngine != null && TargetDataTypeName.HasContent())
            {
                ColumnDataType datatype = BuildDataType();
                TargetDataTypeDescription = datatype.IsUnknown ? null : datatype.ToString();
            }
            else TargetDataTypeDescription = null;
        }
        /// <summary>
        /// Parses the edited type into a throwaway column on the target engine to obtain a
        /// ColumnDataType, and parses and attaches an array element type the same way when one is
        /// set. Precision and scale are assigned after parsing, so the edited values override
        /// whatever the parse produced.
        /// </summary>
        private ColumnDataType BuildDataType()
        {
            var newDataType = MetaAdapter.Creator.NewColumn(_targetEngine, "temp_column");
            newDataType.ParseTypeName(TargetDataTypeName);

            if (TargetArrayDataTypeName.HasContent())
            {
                var newArrayDataType = MetaAdapter.Creator.NewColumn(_targetEngine, "temp_column");
                newArrayDataType.ParseTypeName(TargetArrayDataTypeName);
                newDataType.DataType.ArrayElementType = newArrayDataType.DataType;
            }

            newDataType.DataType.Precision = TargetPrecision;
            newDataType.DataType.Scale = TargetScale;

            return newDataType.DataType;
        }
        public bool TargetIncrementing
        {
            get => _targetIncrementing;
            set
            {
                if (_targetIncrementing == value) return;

                _targetIncrementing = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetIncrementing)));
            }
        }
        public bool HasPrecision
        {
            get => _hasPrecision;
            set
            {
                if (_hasPrecision == value) return;

                _hasPrecision = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(HasPrecision)));
            }
        }
        public bool HasScale
        {
            get => _hasScale;
            set
            {
                if (_hasScale == value) return;

                _hasScale = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(HasScale)));
            }
        }
        public bool InvalidSourceDataType
        {
            get => _invalidSourceDataType;
            set
            {
                if (_invalidSourceDataType == value) return;

                _invalidSourceDataType = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(InvalidSourceDataType)));
            }
        }
        public bool TargetIsArray
        {
            get => _targetIsArray;
            set
            {
                if (_targetIsArray == value) return;

                _targetIsArray = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetIsArray)));
            }
        }
        public string TargetDefault
        {
            get => _targetDefault;
            set
            {
                if (string.Equals(_targetDefault, value)) return;

                _targetDefault = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetDefault)));
            }
        }
        public bool TargetNotNull
        {
            get => _targetNotNull;
            set
            {
                if (_targetNotNull == value) return;

                _targetNotNull = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetNotNull)));
            }
        }
        public int TargetScale
        {
            get => _targetScale;
            set
            {
                if (_targetScale == value) return;

                _targetScale = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetScale)));
            }
        }
        public int TargetPrecision
        {
            get => _targetPrecision;
            set
            {
                if (_targetPrecision == value) return;

                _targetPrecision = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetPrecision)));
            }
        }
        public string TargetDataTypeName
        {
            get => _targetDataTypeName;
            set
            {
                if (string.Equals(_targetDataTypeName, value)) return;

                _targetDataTypeName = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetDataTypeName)));
            }
        }
        public string TargetArrayDataTypeName
        {
            get => _targetArrayDataTypeName;
            set
            {
                if (string.Equals(_targetArrayDataTypeName, value)) return;

                _targetArrayDataTypeName = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetArrayDataTypeName)));
            }
        }
        public string TargetDataTypeDescription
        {
            get => _targetDataTypeDescription;
            set
            {
                if (string.Equals(_targetDataTypeDescription, value)) return;

                _targetDataTypeDescription = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetDataTypeDescription)));
            }
        }
        public string DataTypeDescription
        {
            get => _dataTypeDescription;
            set
            {
                if (string.Equals(_dataTypeDescription, value)) return;

                _dataTypeDescription = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(DataTypeDescription)));
            }
        }
        public bool SelectionEnabled
        {
            get => _selectionEnabled;
            set
            {
                if (_selectionEnabled == value) return;

                _selectionEnabled = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(SelectionEnabled)));
            }
        }
        public string ToolTipText
        {
            get => _toolTipText;
            set
            {
                if (string.Equals(_toolTipText, value)) return;

                _toolTipText = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(ToolTipText)));
            }
        }
        public TableMappingViewModel ParentTable
        {
            get => _parentTable;
            set
            {
                if (Equals(_parentTable, value)) return;

                _parentTable = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(ParentTable)));
            }
        }
        public bool Valid
        {
            get => _valid;
            set
            {
                if (_valid == value) return;

                _valid = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(Valid)));
            }
        }
        public string Name
        {
            get => _name;
            set
            {
                if (string.Equals(_name, value)) return;

                _name = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(Name)));
            }
        }
        public CustomizedColumn Column { get; }
        /// <summary>
        /// Writes every edited value back to Column; until this runs, the model keeps its earlier
        /// values.
        /// </summary>
        public void Apply()
        {
            Column.Selected = Selected;

            Column.TargetName = TargetName;
            Column.TargetDataTypeName = TargetDataTypeName;
            Column.TargetArrayDataTypeName = TargetArrayDataTypeName;
            Column.TargetPrecision = TargetPrecision;
            Column.TargetScale = TargetScale;
            Column.TargetNotNull = TargetNotNull;
            Column.TargetDefault = TargetDefault;
            Column.TargetIncrementing = TargetIncrementing;
        }
        public string TargetName
        {
            get => _targetName;
            set
            {
                if (string.Equals(_targetName, value)) return;

                _targetName = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetName)));
            }
        }
        public bool Selected
        {
            get => _selected;
            set
            {
                if (_selected == value) return;

                _selected = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(Selected)));
                // ColumnColor is computed from Selected, so its change is announced here too.
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(ColumnColor)));
            }
        }
        public bool InKey
        {
            get => _inKey;
            set
            {
                if (_inKey == value) return;

                _inKey = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(InKey)));
            }
        }
        /// <summary>
        /// Looked up in the application resources on every read; if the key is missing or is not a
        /// SolidColorBrush, the as-cast yields null.
        /// </summary>
        public SolidColorBrush ColumnColor => Application.Current.Resources[Selected ? "HighlightBrush" : "RegularPaneBrush"] as SolidColorBrush;
        public ObservableCollectionExtended<string> TargetColumnNamesView
        {
            get => _targetColumnNamesView;
            set
            {
                if (Equals(_targetColumnNamesView, value)) return;

                _targetColumnNamesView = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(TargetColumnNamesView)));
            }
        }
        /// <summary>
        /// Starts from valid and stops at the first broken rule, so an unselected column is always
        /// valid. A selected column needs a type that builds as valid and a non-blank target name.
        /// When the table is manually mapped, the type name must also appear among the parent's
        /// target types. When the table is also matching an existing one, the target name must
        /// equal an existing name ordinally, so Id against ID fails.
        /// </summary>
        public void CheckValidity()
        {
            Valid = true;

            if (Selected)
            {
                if (!BuildDataType().Valid || string.IsNullOrWhiteSpace(TargetName))
                {
                    Valid = false; return;
                }

                if (ParentTable.ManuallyMapped)
                {
                    if (!ParentTable.TargetDataTypes.AnyEqualsSimple(TargetDataTypeName))
                    {
                        Valid = false; return;
                    }

                    if (ParentTable.IsMatchingExisting && !(ParentTable.TargetColumnNames?.AnyEqual(TargetName, StringComparison.Ordinal) ?? false))
                    {
                        Valid = false;
                    }
                }
            }
        }
        /// <summary>
        /// Does nothing unless the parent allows only existing target columns to be picked. A null
        /// name falls back to the source column Name for the lookup.
        /// </summary>
        public void LoadExistingColumnData(string targetColumnName)
        {
            if (!ParentTable.IsManuallyMappedTargetColumnSelectableOnly) return;
            
            Table targetTable = ParentTable.TargetMetaTable;
            TargetName = targetColumnName;

            TableColumn targetColumn = targetTable?.FindColumn(targetColumnName ?? Name);
            if (targetColumn != null)
            {
                // If the found column's name differs from the name passed in, this assignment
                // raises the TargetName subscription, and the method runs again with that name.
                TargetName = targetColumn.Name;
                TargetDataTypeName = targetColumn.DataType.TypeName;
                TargetPrecision = targetColumn.DataType.Precision;
                TargetScale = targetColumn.DataType.Scale;
                TargetNotNull = targetColumn.NotNull;
                TargetDefault = targetColumn.Default?.ToString();
                TargetIncrementing = targetColumn.Incrementing;

                BuildTargetDataTypeDescription();
                // Writes the loaded attributes to Column straight away, together with the current
                // selection and the array type name.
                Apply();
            }
            else
            {
                // With no matching column, the typed name stays, but the type and its description
                // are cleared.
                TargetDataTypeName = null;
                TargetDataTypeDescription = null;
            }
            // This column's Valid is refreshed first, and then the parent rechecks the table.
            CheckValidity();
            ParentTable.CheckValidity();
        }
    }
}
