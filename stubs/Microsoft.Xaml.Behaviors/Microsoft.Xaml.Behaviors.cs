// Stand-in for Microsoft.Xaml.Behaviors.Wpf, which the registry's list doesn't hold. It holds only what
// 003_FullConvert's triggers (App/Controls/AddCommandInputBinding.cs, App/Widgets/App.Widgets.cs
// InputBindingTrigger) use, written from those calls: a trigger is attached to one element
// (AssociatedObject, OnAttached, OnDetaching) and InvokeActions runs each of its actions in order.
using System.Collections.ObjectModel;
using System.Windows;

namespace Microsoft.Xaml.Behaviors;

/// <summary>One action that a trigger runs.</summary>
public abstract class TriggerAction : DependencyObject
{
    protected internal abstract void Invoke(object parameter);
}

public abstract class TriggerBase : DependencyObject
{
    public Collection<TriggerAction> Actions { get; } = [];

    protected DependencyObject AssociatedObjectBase { get; private set; }

    /// <summary>Attaches the trigger to an element and lets the trigger hook it.</summary>
    public void Attach(DependencyObject dependencyObject)
    {
        if (ReferenceEquals(dependencyObject, AssociatedObjectBase)) return;
        if (AssociatedObjectBase != null) throw new InvalidOperationException("The trigger is already attached to another element.");
        AssociatedObjectBase = dependencyObject;
        OnAttached();
    }

    public void Detach()
    {
        OnDetaching();
        AssociatedObjectBase = null;
    }

    protected virtual void OnAttached() { }

    protected virtual void OnDetaching() { }

    protected void InvokeActions(object parameter)
    {
        foreach (var action in Actions) action.Invoke(parameter);
    }
}

public abstract class TriggerBase<T> : TriggerBase where T : DependencyObject
{
    protected T AssociatedObject => (T)AssociatedObjectBase;
}
