/*
 * Maps one object's source name and kind to a target name, with per-item renames, and looks up an
 * item's target name.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Meta;
using Parser.Base.Interfaces.Ast;
using Parser.Omni;
using Util;

namespace Parser.Base.Binding
{
    public record ObjectRenameMapping
    {
        /// <summary>
        /// This is the record copy constructor that with-expressions use; SetsRequiredMembers lets
        /// it satisfy the required members, and the copy shares the same Items array.
        /// </summary>
        [SetsRequiredMembers]
        protected ObjectRenameMapping(ObjectRenameMapping original)
        {
            Name = original.Name;
            TargetName = original.TargetName;
            Type = original.Type;
            Items = original.Items;
        }

        public ObjectRenameMapping()
        {
            Items = Array.Empty<ItemRenameMapping>();
        }
        public required ObjectName Name { get; init; }
        public required ObjectName TargetName { get; init; }
        public required ContextType Type { get; init; }
        public ItemRenameMapping[] Items { get; init; }

        /// <summary>
        /// The first item whose Name matches through EqInsensitive wins; when nothing matches, the
        /// method returns false with a null targetName.
        /// </summary>
        public bool TryGetItemTarget(string itemName, out string targetName)
        {
            var mapping = Items?.FirstOrDefault(i => i.Name.EqInsensitive(itemName.AsSpan()));
            targetName = mapping?.TargetName;

            return mapping != null;
        }
    }
}
