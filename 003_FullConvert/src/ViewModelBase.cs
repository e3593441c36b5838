/*
 * Bases of the view models that don't derive from NotifyingModel directly. ViewModelBase is a
 * NotifyingModel (a ReactiveObject, so WhenAnyValue and ToProperty work on it) that also answers
 * the Caliburn-style NotifyOfPropertyChange and OnPropertyChanged, both by the calling member's
 * name. ViewModelBase2 is the base of WaitingViewModel, which raises its own PropertyChanged event.
 */
using System.Runtime.CompilerServices;
using ReactiveUI;

public class ViewModelBase : NotifyingModel
{
    protected void NotifyOfPropertyChange([CallerMemberName] string propertyName = null)
    {
        this.RaisePropertyChanged(propertyName);
    }

    /// <summary>Caliburn's form that names the property by a lambda, such as () => Info.</summary>
    protected void NotifyOfPropertyChange<TProperty>(System.Linq.Expressions.Expression<Func<TProperty>> property)
    {
        this.RaisePropertyChanged(((System.Linq.Expressions.MemberExpression)property.Body).Member.Name);
    }

    protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
    {
        this.RaisePropertyChanged(propertyName);
    }
}

public abstract class ViewModelBase2
{
}
