/*
 * Turns the messages logged for one database object into display lines, collapsing repeats into
 * one line prefixed with its count. Either public constructor fills Items and ItemsCounted once.
 * With null or empty input both stay empty arrays.
 */
using System;
using System.Linq;

using Util;

using Meta;

namespace FullConvert.ViewModels
{
    public class ObjectItemsViewModel : NotifyingModel
    {

        public string[] Items { get; } = Array.Empty<string>();
        public string[] ItemsCounted { get; } = Array.Empty<string>();

        private ObjectItemsViewModel(QualifiedName objectName)
        {
            // A null name is replaced by QualifiedName.Empty, so ObjectName is never null.
            ObjectName = objectName ?? QualifiedName.Empty;
        }

        public ObjectItemsViewModel(QualifiedName objectName, string[] items)
            : this(objectName)
        {
            if (items != null && items.Length > 0)
            {

                this.Items = items;

                // Items keeps every duplicate, while ItemsCounted holds one line per distinct
                // message in first-seen order; ["a","b","a"] gives "(2)    a" and "b".
                this.ItemsCounted = Items
                    .Distinct()
                    .Select(x => GetMessageText(Items.Count(y => y == x), x))
                    .ToArray();

            }
        }

        public ObjectItemsViewModel(QualifiedName objectName, MessageCollection items)
            : this(objectName)
        {
            if (items != null && items.Length > 0)
            {

                this.Items = items.Messages.Keys.ToArray();

                // Here the counts come from the collection itself, and Items holds only its
                // distinct keys.
                this.ItemsCounted = Items.Select(x => GetMessageText(items.Messages[x], x)).ToArray();

            }
        }

        /// <summary>
        /// "(n) " is padded to six characters and followed by a space, so text after one- and
        /// two-digit counts starts in the same column. A count of one shows the trimmed text alone,
        /// and null text becomes an empty string.
        /// </summary>
        private static string GetMessageText(int count, string x)
        {
            return (count == 1)
                ? x?.Trim() ?? ""
                : ($"({count}) "
                    .PadRight(6, ' ')
                    + " " + x)
                    .Trim();
        }

        public QualifiedName ObjectName { get; }
    }
}
