/*
 * The direct writer that Loader asks IDatabase.GetDirectTableWriter for when the
 * source reads hierarchically (JSON and the like): besides rows it takes one hierarchy step at a time,
 * as the hierarchical reader's CurrentHierarchy gives it.
 */
using Meta.Interfaces;

public interface IDirectDataWriterHierarchical : IDirectDataWriter
{
    void WriteHierarchy(HierarchyToken token, string elementName, object value, bool isNullElement);
}
