/*
 * Collects autocomplete items in insertion order. AddItem appends and returns the new count, Items
 * hands out a copy, and Clear empties the list.
 */
using System.Collections.Generic;
using System.Linq;

namespace Parser.TSQL.SqlServer.Intelli
{
    public class AutoCompleteList
    {
        readonly List<AutoCompleteItem> _items = new List<AutoCompleteItem>();

        /// <summary>
        /// Gets the items.
        /// </summary>
        /// <value>The items.</value>
        public AutoCompleteItem[] Items
        {
            // Builds a fresh array on each read, so changing it leaves the list untouched.
            get { return _items.ToArray(); }
        }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        public void Clear()
        {
            _items.Clear();
        }

        /// <summary>
        /// Adds the item.
        /// </summary>
        /// <param name="item">The item.</param>
        public int AddItem(AutoCompleteItem item)
        {
            _items.Add(item);
            // Returns the count after adding, so the first item added gives 1, one past its index.
            return _items.Count;
        }
    }
}
