/*
 * Forwards a PropertyChangedEventArgs to ReactiveUI's change notification by property name.
 */
using System.ComponentModel;
using ReactiveUI;

public class NotifyingModel : ReactiveObject
{
    protected void NotifyPropertyChanged(PropertyChangedEventArgs args)
    {
        this.RaisePropertyChanged(args.PropertyName);
    }
}
