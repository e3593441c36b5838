/*
 * Forwards a PropertyChangedEventArgs to ReactiveUI's change notification by property name. Set
 * stores a new value in a backing field and announces the property only when the value changed.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using ReactiveUI;

public class NotifyingModel : ReactiveObject
{
    protected void NotifyPropertyChanged(PropertyChangedEventArgs args)
    {
        this.RaisePropertyChanged(args.PropertyName);
    }

    protected bool Set<T>(ref T field, T value, [CallerMemberName] string propertyName = null)
    {
        if (EqualityComparer<T>.Default.Equals(field, value)) return false;
        this.RaiseAndSetIfChanged(ref field, value, propertyName);
        return true;
    }
}
