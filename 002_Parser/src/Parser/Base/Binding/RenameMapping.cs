/*
 * Wraps the per-object rename mappings, and record copies share the same Objects array.
 */
namespace Parser.Base.Binding
{
    public record RenameMapping
    {
        protected RenameMapping(RenameMapping original)
        {
            Objects = original.Objects;
        }

        public RenameMapping()
        {
        }
        public ObjectRenameMapping[] Objects { get; init; }
    }
}
