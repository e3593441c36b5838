/*
 * Keeps named categories and their items as bindable state. Each string or count setter stores a
 * new value and raises a change notification only when the value actually differs. A category
 * holds its items in an observable collection, and its item count is brought in line with that
 * collection when items are added in bulk.
 */
using ActiproSoftware.Windows.Extensions;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;

namespace FullConvert.ViewModels
{
    /// <summary>
    /// Represents a category item.
    /// </summary>
    public class CategoryItemViewModel : ViewModelBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CategoryItemViewModel"/> class.
        /// </summary>
        public CategoryItemViewModel(string name, string description = null)
        {
            // Both assignments go through the setters, so a non-null name raises a Name change
            // during construction, while a null description equals the unset field and raises
            // nothing.
            Name = name;
            Description = description;
        }

        /// <summary>
        /// Gets or sets the category name.
        /// </summary>
        public string Name
        {
            get => _name;
            set
            {
                // Ordinal comparison is case-sensitive and treats two nulls as equal, so setting
                // "Orders" over "Orders" raises nothing, but setting "orders" does.
                if (string.Equals(_name, value, StringComparison.Ordinal))
                    return;

                _name = value;

                NotifyPropertyChanged(PropertyChangedArgsCache.Name);
            }
        }

        /// <summary>
        /// Gets or sets the description.
        /// </summary>
        public string Description
        {
            get => _description;
            set
            {
                if (string.Equals(_description, value, StringComparison.Ordinal))
                    return;

                _description = value;

                NotifyPropertyChanged(PropertyChangedArgsCache.Description);
            }
        }

        /// <summary>
        /// Gets or sets the tooltip.
        /// </summary>
        public string ToolTip
        {
            // The constructor does not set the tooltip, so it stays null until assigned.
            get => _toolTip;
            set
            {
                if (string.Equals(_toolTip, value, StringComparison.Ordinal))
                    return;

                _toolTip = value;

                NotifyPropertyChanged(PropertyChangedArgsCache.ToolTip);
            }
        }

        private string _name;
        private string _description;
        private string _toolTip;
    }

    /// <summary>
    /// Represents a category.
    /// </summary>
    public class CategoryViewModel : ViewModelBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CategoryViewModel"/> class.
        /// </summary>
        public CategoryViewModel(string name)
        {
            Name = name;
        }

        /// <summary>
        /// Gets or sets the category name.
        /// </summary>
        public string Name
        {
            get => _name;
            set
            {
                if (string.Equals(_name, value, StringComparison.Ordinal))
                    return;

                _name = value;

                NotifyPropertyChanged(PropertyChangedArgsCache.Name);
            }
        }

        /// <summary>
        /// Gets the items.
        /// </summary>
        public ObservableCollection<CategoryItemViewModel> Items { get; } = new ObservableCollection<CategoryItemViewModel>();

        /// <summary>
        /// Gets or sets the count.
        /// </summary>
        public int Count
        {
            get => _count;
            set
            {
                // Equal counts return early, so re-syncing after adding an empty range raises no
                // notification.
                if (_count == value)
                    return;

                _count = value;

                NotifyPropertyChanged(PropertyChangedArgsCache.Count);
            }
        }

        /// <summary>
        /// Adds a range.
        /// </summary>
        public void AddRange(IEnumerable<CategoryItemViewModel> items)
        {
            // Items raises its own collection notifications. Count is set afterward from the final
            // size, so 3 existing items plus 2 added gives 5.
            ListExtensions.AddRange<CategoryItemViewModel>(Items, items);
            // Count follows Items only through this method, so adding to or removing from Items
            // directly leaves Count unchanged.
            Count = Items.Count;
        }

        private string _name;
        private int _count;
    }
}
