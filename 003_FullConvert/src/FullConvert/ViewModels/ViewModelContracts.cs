/*
 * Small types the view models share and no file held, written from their callers: the favourites
 * menu's item kinds and its owner (ConnectionControlViewModel), which fields a file connection form
 * shows, a collection whose items a view model replaces at once, and a pair of values that
 * WhenAnyValue combines (TableMappingViewModel).
 */
using DynamicData.Binding;
using Meta;

public enum ConnectionFavoriteMenuItemType
{
    Invalid,
    Item,
    Save,
    Remove
}

public interface IConnectionControl
{
    ConnInfo Info { get; }

    void Load(ConnInfo info);

    void ReloadFavorites(EngineType engine);
}

public enum FileConnectionComponents
{
    None,
    Password,
    UsernamePassword
}

/// <summary>
/// An observable collection whose SetItems replaces every item with one reset notification.
/// </summary>
public class ObservableList<T> : ObservableCollectionExtended<T>
{
    public void SetItems(IEnumerable<T> items) => Load(items);
}

public readonly record struct ValuePair<T1, T2>(T1 First, T2 Second)
{
    public T1 GetFirst() => First;

    public T2 GetSecond() => Second;
}
