/*
 * Shows a paged list to bound screens while its count and pages are fetched on thread-pool
 * threads. LoadCount and LoadPage mark the list as loading and queue the work. Each worker then
 * blocks on Send until the completion handler has run on the captured context. That handler stores
 * the result, clears IsLoading once no other fetch is pending and raises a Reset so bindings
 * re-read everything. Build the list
 * on the thread whose context should get these updates, because the context is captured in the
 * constructor.
 */
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Threading;

public sealed class AsyncObservableList<T> : PagedList<T>, INotifyCollectionChanged, INotifyPropertyChanged
{
    private readonly SynchronizationContext syncContext;
    private bool isLoading;
    private int pendingLoads;

    public AsyncObservableList(PageSource<T> source) : base(source)
    {
        syncContext = SynchronizationContext.Current;
    }

    public AsyncObservableList(PageSource<T> source, int pageSize) : base(source, pageSize)
    {
        syncContext = SynchronizationContext.Current;
    }

    public AsyncObservableList(PageSource<T> source, int pageSize, int pageTimeout) : base(source, pageSize, pageTimeout)
    {
        syncContext = SynchronizationContext.Current;
    }

    protected SynchronizationContext GetSyncContext() => syncContext;

    public event NotifyCollectionChangedEventHandler CollectionChanged;

    protected void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
    {
        CollectionChanged?.Invoke(this, e);
    }

    private void RaiseCollectionReset()
    {
        OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
    }

    public event PropertyChangedEventHandler PropertyChanged;

    protected void OnPropertyChanged(PropertyChangedEventArgs e)
    {
        PropertyChanged?.Invoke(this, e);
    }

    private void RaisePropertyChanged(string propertyName)
    {
        OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
    }

    public bool IsLoading
    {
        get => isLoading;
        set
        {
            // Setting the same value again returns early, so it raises no events.
            if (isLoading == value)
                return;

            isLoading = value;
            OnPropertyChanged(PropertyChangedArgsCache.IsLoading);
            RaisePropertyChanged(StringResources.GetString(-1029251503));
        }
    }

    protected override void LoadCount()
    {
        // Count drops to zero first, so the screen shows an empty list until the total arrives.
        Count = 0;
        Interlocked.Increment(ref pendingLoads);
        IsLoading = true;
        ThreadPool.QueueUserWorkItem(LoadCountWork);
    }

    private void LoadCountWork(object state)
    {
        int count = GetTotalCount();
        GetSyncContext().Send(LoadCountCompleted, count);
    }

    private void LoadCountCompleted(object state)
    {
        Count = (int)state;
        IsLoading = Interlocked.Decrement(ref pendingLoads) > 0;
        // A Reset tells bindings that the whole list may differ now that the count has changed.
        RaiseCollectionReset();
    }

    protected override void LoadPage(int pageIndex)
    {
        Interlocked.Increment(ref pendingLoads);
        IsLoading = true;
        ThreadPool.QueueUserWorkItem(state =>
        {
            int index = (int)state;
            IList<T> page = FetchPage(index);
            // The index is packed with the page so the handler on the context thread knows which
            // slot to fill.
            GetSyncContext().Send(LoadPageCompleted, new object[] { index, page });
        }, pageIndex);
    }

    private void LoadPageCompleted(object state)
    {
        var args = (object[])state;
        int pageIndex = (int)args[0];
        var page = (IList<T>)args[1];
        SetPage(pageIndex, page);
        IsLoading = Interlocked.Decrement(ref pendingLoads) > 0;
        RaiseCollectionReset();
    }
}
