/*
 * Where a PagedList gets its items, written from its callers (PagedList, AsyncObservableList,
 * DiffRowViewModelProvider): the total count, and a run of items from a start index, which may be
 * shorter than asked when the source runs out.
 */
public interface PageSource<T>
{
    int FetchCount();

    IList<T> FetchRange(int startIndex, int count);
}
