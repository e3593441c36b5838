/*
 * Keeps the recent-projects list: entries are read from the log database into a cache keyed by
 * name, filtered by the search text and bound newest-first to ItemsView for display. Add and
 * Remove change the database and then reload the whole list rather than patching the cache.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Reactive.Concurrency;
using System.Threading.Tasks;
using DynamicData;
using DynamicData.Binding;
using ReactiveUI;
using Splat;
using Util;
using Util.Extensions;

namespace FullConvert.ViewModels
{
    public class RecentsViewModel : NotifyingModel
    {
        private readonly string _projectFileExtension;
        private readonly Func<HistoryEntry, Task> _callback;

        private ObservableCollectionExtended<RecentProjectViewModel> _itemsView = new();
        private string _filterText;

        public RecentsViewModel(Func<HistoryEntry, Task> callback, string projectFileExtension)
        {
            // Keyed by Name, so entries that share a name collapse into one row, with the last one
            // added winning.
            Items = new SourceCache<RecentProjectViewModel, string>(x => x.Name);
            _callback = callback;
            _projectFileExtension = projectFileExtension;

            // Fills the cache before the pipeline below connects; Connect then emits those items
            // as its first change set.
            Reload();

            // Re-filters whenever FilterText changes, sorts by DateUpdated descending so a later
            // entry lists above an earlier one, and disposes rows as they leave the cache.
            Items
                .Connect()
                .Filter(this.WhenAnyValue(x => x.FilterText, CreatePredicate))
                .SortAndBind(ItemsView, SortExpressionComparer<RecentProjectViewModel>.Descending(x => x.DateUpdated))
                .DisposeMany()
                .Subscribe();
        }

        public SourceCache<RecentProjectViewModel, string> Items { get; }

        public ObservableCollectionExtended<RecentProjectViewModel> ItemsView
        {
            get => _itemsView;
            set
            {
                if (Equals(_itemsView, value))
                {
                    return;
                }

                _itemsView = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.ItemsView);
            }
        }

        public void Reload()
        {
            HistoryEntry[] items = LogDatabase.GetEntries();
            // Suspends ItemsView notifications so the clear and re-add reach bound views as one
            // update rather than as a removal and an addition per row.
            using (this.ItemsView.SuspendNotifications())
            {
                this.Items.Clear();
                // Only history entries whose names end in one of these project extensions become
                // rows; the others stay in the database but are not listed.
                var newItems = items
                    .Where(x => x.Name.EndsWithSimple(".fullconvert", ".fc", ".ffcf", ".hashesconfig"))
                    .Select(item => new RecentProjectViewModel(item, _projectFileExtension, _callback));
                this.Items.AddOrUpdate(newItems);
            }
        }

        public void Add(string name, string type, string description)
        {
            LogDatabase.AddEntry(name, type, description);
            Reload();
        }

        public void Remove(HistoryEntry item)
        {
            LogDatabase.DeleteEntry(item.Name);
            Reload();
        }

        public string FilterText
        {
            get => _filterText;
            set
            {
                if (string.Equals(_filterText, value, StringComparison.Ordinal))
                {
                    return;
                }
                _filterText = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.FilterText);
            }
        }

        private static Func<RecentProjectViewModel, bool> CreatePredicate(string filter)
        {
            // An empty filter lets every row through; otherwise a row is shown when its combined
            // caption, description and type text contains the filter.
            return item => filter.IsNullOrEmpty() || item.FilterText.ContainsSimple(filter);
        }
    }
}
