// Stand-in for the attribute types of MethodBoundaryAspect.Fody (not served by any registry here).
// Only the members the Util aspects use; no weaver runs, so the hooks are called only by whoever calls them.
using System.Reflection;

namespace MethodBoundaryAspect.Fody.Attributes;

/// <summary>What the woven method does after OnException: rethrow (Continue) or return ReturnValue (Return).</summary>
public enum FlowBehavior
{
    Continue,
    Return,
}

/// <summary>What a boundary hook is told about the method call it surrounds.</summary>
public class MethodExecutionArgs
{
    public object Instance { get; set; }
    public MethodBase Method { get; set; }
    public object[] Arguments { get; set; }
    public object ReturnValue { get; set; }
    public Exception Exception { get; set; }
    public FlowBehavior FlowBehavior { get; set; }
    public object MethodExecutionTag { get; set; }
}

/// <summary>Base of the aspects: hooks on entry, exit and exception of a method.</summary>
[AttributeUsage(AttributeTargets.Assembly | AttributeTargets.Class | AttributeTargets.Method | AttributeTargets.Constructor | AttributeTargets.Property, AllowMultiple = true)]
public abstract class OnMethodBoundaryAspect : Attribute
{
    public virtual void OnEntry(MethodExecutionArgs arg) { }
    public virtual void OnExit(MethodExecutionArgs arg) { }
    public virtual void OnException(MethodExecutionArgs arg) { }
}
