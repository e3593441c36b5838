/*
 * Pairs a source column with the target column it loads into.
 */
namespace Meta.Loader;

public record LoaderColumnMapping(LoaderColumnInfo Source, LoaderColumnInfo Target) {
    public void Deconstruct(out LoaderColumnInfo Source, out LoaderColumnInfo Target) {
        Source = this.Source;
        Target = this.Target;
    }
}
