/*
 * Wraps one database object for the dashboard, keeping its name, its metadata type, a
 * type-specific icon string and the categories it is listed under. The constructor fills the
 * categories before it picks the icon. The Is* flags let bindings test the type without comparing
 * enums.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Generic;

using Meta;
using Meta.Interfaces;

namespace FullConvert.ViewModels
{
    public class ObjectViewModel : NotifyingModel
    {

        /// <summary>
        /// The same collection instance is kept for the object's lifetime; Populate refills it in
        /// place, so anything bound to it sees the change through collection notifications.
        /// </summary>
        public ObservableCollection<CategoryViewModel> Categories { get; } = new ObservableCollection<CategoryViewModel>();

        public ObjectViewModel(IDatabaseObject obj, MetadataObjectType type, IEnumerable<CategoryViewModel> categories)
        {
            Obj = obj;
            Name = obj.Name;
            Type = type;
            Populate(categories);
            SetIcon();
        }

        public IDatabaseObject Obj { get; }

        public void Populate(IEnumerable<CategoryViewModel> categories)
        {
            // Clearing first means a repeated call replaces the categories instead of appending,
            // and an empty sequence leaves none.
            Categories.Clear();

            foreach (var category in categories)
            {
                Categories.Add(category);
            }
        }

        public bool IsTable => Type == MetadataObjectType.Table;
        public bool IsView => Type == MetadataObjectType.View;
        public bool IsProcedure => Type == MetadataObjectType.StoredProcedure;
        public bool IsFunction => Type == MetadataObjectType.Function;
        public bool IsTrigger => Type == MetadataObjectType.Trigger;
        public bool IsUserDefinedType => Type == MetadataObjectType.UserDefinedType;

        public bool IsTableOrView => IsTable || IsView;

        private void SetIcon()
        {
            // Procedures and functions share one icon. User-defined types fall through to the
            // default together with any type not listed.
            switch (Type)
            {
                case MetadataObjectType.Table:
                    Icon = "";
                    break;

                case MetadataObjectType.View:
                    Icon = "";
                    break;

                case MetadataObjectType.StoredProcedure:
                case Meta.MetadataObjectType.Function:
                    Icon = "";
                    break;

                case MetadataObjectType.Trigger:
                    Icon = "";
                    break;

                case MetadataObjectType.UserDefinedType:
                default:
                    Icon = "";
                    break;
            }
        }

        public QualifiedName Name { get; }
        public MetadataObjectType Type { get; }

        private string? _Icon;

        public string? Icon
        {
            get { return _Icon; }
            set
            {
                if (string.Equals(_Icon, value, StringComparison.Ordinal) == false)
                {
                    _Icon = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.Icon);
                }
            }
        }
    }
}
