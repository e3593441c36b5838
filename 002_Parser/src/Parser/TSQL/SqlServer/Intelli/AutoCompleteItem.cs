/*
 * Holds one autocomplete entry as a caption, a value and an item type. Caption and value are fixed
 * at construction, while Type is a public field that callers can reassign later.
 */
using System;

namespace Parser.TSQL.SqlServer.Intelli
{
    public class AutoCompleteItem
    {
        private readonly string _caption;
        private readonly string _value;

        /// <summary>
        /// Public mutable field, unlike the read-only caption and value, so an item's type can
        /// change after it is built.
        /// </summary>
        public AutoCompleteItemType Type;

        public AutoCompleteItem(string caption, string value, AutoCompleteItemType itemType)
        {
            _caption = caption;
            _value = value;
            Type = itemType;
        }

        /// <summary>
        /// Uses one string for both caption and value, so new AutoCompleteItem("GETDATE", t) has
        /// Caption and Value both "GETDATE".
        /// </summary>
        public AutoCompleteItem(string value, AutoCompleteItemType type)
            : this(value, value, type)
        {
        }

        public string Value
        {
            get { return _value; }
        }

        public string Caption
        {
            get { return _caption; }
        }

        /// <summary>
        /// Formats as "Type: Caption (Value)", for example "X: GETDATE (GETDATE)" for a type member
        /// named X.
        /// </summary>
        public override string ToString()
        {
            return string.Format("{0}: {1} ({2})", Type, Caption, Value);
        }
    }
}
