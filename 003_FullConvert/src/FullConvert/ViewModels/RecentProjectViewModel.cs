/*
 * Wraps one history entry as a read-only row for the recent-projects list. The constructor derives
 * every display value once from the entry and the given project file extension, and stores each
 * through an init setter that raises a change notification; after that nothing changes. Open hands
 * the stored entry back to the callback supplied by the creator, so the row itself never opens
 * anything.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using Util;
using Util.Extensions;

namespace FullConvert.ViewModels
{
    public class RecentProjectViewModel : NotifyingModel
    {
        /// <summary>
        /// Callback supplied by the owner; Open passes it the stored entry and returns its task
        /// unchanged.
        /// </summary>
        private readonly Func<HistoryEntry, Task> action;
        private readonly HistoryEntry item;

        private readonly string caption;
        private readonly string typeDescription;
        private readonly string description;
        private readonly string icon;
        private readonly DateTime dateUpdated;
        private readonly string popupText;
        private readonly string filterText;

        public RecentProjectViewModel(HistoryEntry item, string projectFileExtension, Func<HistoryEntry, Task> action)
        {
            this.item = item;
            this.action = action;

            DateUpdated = item.GetDate();

            // The stored type string is converted to ReplicationProjectType once, and
            // TypeDescription, PopupText and Icon all come from this one value.
            ReplicationProjectType type = item.Type.ToEnum<ReplicationProjectType>();
            TypeDescription = type.DisplayName();
            // Uses Name, the raw entry name, rather than Caption, so the popup keeps the full name
            // with its extension.
            PopupText = $"{TypeDescription}: {Name}";

            Description = item.Description;
            // Path.GetFileNameWithoutExtension drops both the folder and the extension: with
            // extension .fc, a name such as C:\Work\Sales.fc becomes Sales, while a name with any
            // other ending is shown whole.
            Caption = item.Name.EndsWithSimple(projectFileExtension) ? Path.GetFileNameWithoutExtension(item.Name) : item.Name;
            // Only the Conversion type (dataset to dataset) gets the dataset icon; every other type falls back to the
            // table icon.
            Icon = type == ReplicationProjectType.Conversion ? "/Assets/datasetToDataset.png" : "/Assets/tableToTable.png";
            // The parts are joined without separators, so a search string can match across the
            // boundary between Caption and Description.
            FilterText = Caption + Description + TypeDescription;
        }

        public string Name => item.Name;

        public string Caption
        {
            get => caption;
            // Init setters run only during construction, so the equality check merely skips a
            // notification when the value is already in place.
            init
            {
                if (string.Equals(caption, value, StringComparison.Ordinal))
                {
                    return;
                }

                caption = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Caption);
            }
        }

        public string TypeDescription
        {
            get => typeDescription;
            init
            {
                if (string.Equals(typeDescription, value, StringComparison.Ordinal))
                {
                    return;
                }

                typeDescription = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.TypeDescription);
            }
        }

        public string Description
        {
            get => description;
            init
            {
                if (string.Equals(description, value, StringComparison.Ordinal))
                {
                    return;
                }

                description = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Description);
            }
        }

        public string Icon
        {
            get => icon;
            init
            {
                if (string.Equals(icon, value, StringComparison.Ordinal))
                {
                    return;
                }

                icon = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Icon);
            }
        }

        public DateTime DateUpdated
        {
            get => dateUpdated;
            init
            {
                if (DateTime.Equals(dateUpdated, value))
                {
                    return;
                }

                dateUpdated = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.DateUpdated);
            }
        }

        public string PopupText
        {
            get => popupText;
            init
            {
                if (string.Equals(popupText, value, StringComparison.Ordinal))
                {
                    return;
                }

                popupText = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.PopupText);
            }
        }

        public string FilterText
        {
            get => filterText;
            init
            {
                if (string.Equals(filterText, value, StringComparison.Ordinal))
                {
                    return;
                }
                filterText = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.FilterText);
            }
        }

        /// <summary>
        /// Does no work itself; any failure comes from the callback's task.
        /// </summary>
        public Task Open()
        {
            return this.action(this.item);
        }
    }
}
