/*
 * Holds one DDL script entry: a DdlType, an enabled flag, a name, and arrays of view, procedure
 * and function models, with equality, hashing, printing and cloning. Equality and hashing compare
 * the scalar fields by value but the three arrays by reference, so two scripts whose separate
 * arrays have equal contents are unequal. Clone is shallow and shares the arrays with the
 * original.
 */
using System.Runtime.CompilerServices;
using System.Text;
using MetaAdapter.Base.Model;
using ReplicationEngine.WorkItems.Metadata;

public sealed class DdlScript : IEquatable<DdlScript>
{
    private DdlType _ddlType;
    private bool _isEnabled;
    private string _name;
    private ViewModel[] _views;
    private ProcedureModel[] _procedures;
    private FunctionModel[] _functions;
    /// <summary>
    /// Copies array references, not the arrays themselves. Editing an element through one script
    /// shows in its clone, while a Set call on one script replaces only that script's own array.
    /// </summary>
    protected DdlScript(DdlScript original)
    {
        _ddlType = original._ddlType;
        _isEnabled = original._isEnabled;
        _name = original._name;
        _views = original._views;
        _procedures = original._procedures;
        _functions = original._functions;
    }
    public DdlScript()
    {
    }
    protected Type GetEqualityContract()
    {
        return typeof(DdlScript);
    }
    public DdlType GetDdlType()
    {
        return _ddlType;
    }
    public void SetDdlType(DdlType value)
    {
        _ddlType = value;
    }
    public bool GetIsEnabled()
    {
        return _isEnabled;
    }
    public void SetIsEnabled(bool value)
    {
        _isEnabled = value;
    }
    public string GetName()
    {
        return _name;
    }
    public void SetName(string value)
    {
        _name = value;
    }
    public ViewModel[] GetViews()
    {
        return _views;
    }
    public void SetViews(ViewModel[] value)
    {
        _views = value;
    }
    public ProcedureModel[] GetProcedures()
    {
        return _procedures;
    }
    public void SetProcedures(ProcedureModel[] value)
    {
        _procedures = value;
    }
    public FunctionModel[] GetFunctions()
    {
        return _functions;
    }
    public void SetFunctions(FunctionModel[] value)
    {
        _functions = value;
    }
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(ResourceStrings.GetString(-1948798687));
        builder.Append(ResourceStrings.GetString(-1948799053));
        // PrintMembers always returns true, so a space always comes before '}'.
        if (PrintMembers(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }
    protected bool PrintMembers(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948797240));
        builder.Append(GetDdlType().ToString());
        builder.Append(ResourceStrings.GetString(-1948797191));
        builder.Append(GetIsEnabled().ToString());
        builder.Append(ResourceStrings.GetString(-1948797211));
        builder.Append((object?)GetName());
        builder.Append(ResourceStrings.GetString(-1948797298));
        // Arrays are appended through object.ToString, which gives the array's type name rather
        // than its items. A null array or null name adds nothing.
        builder.Append((object?)GetViews());
        builder.Append(ResourceStrings.GetString(-1948797249));
        builder.Append((object?)GetProcedures());
        builder.Append(ResourceStrings.GetString(-1948797275));
        builder.Append((object?)GetFunctions());
        return true;
    }
    public static bool operator !=(DdlScript left, DdlScript right)
    {
        return !(left == right);
    }
    /// <summary>
    /// Two null operands are equal. A null left operand with a non-null right operand is unequal.
    /// </summary>
    public static bool operator ==(DdlScript left, DdlScript right)
    {
        return object.ReferenceEquals(left, right) || ((object)left != null && left.Equals(right));
    }
    public override int GetHashCode()
    {
        // Each field's hash is folded in by multiplying the running value by the constant and
        // adding the hash. Arrays contribute their reference hash, and overflow wraps.
        return (((((EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + EqualityComparer<DdlType>.Default.GetHashCode(_ddlType)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(_isEnabled)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(_name)) * -1521134295 + EqualityComparer<ViewModel[]>.Default.GetHashCode(_views)) * -1521134295 + EqualityComparer<ProcedureModel[]>.Default.GetHashCode(_procedures)) * -1521134295 + EqualityComparer<FunctionModel[]>.Default.GetHashCode(_functions);
    }
    public override bool Equals(object? obj)
    {
        return Equals(obj as DdlScript);
    }
    public bool Equals(DdlScript? other)
    {
        // The contract check limits equality to DdlScript. Arrays must be the same instances, or
        // both null, to match, and names are compared ordinally and case-sensitively.
        return object.ReferenceEquals(this, other) || ((object)other != null && GetEqualityContract() == other.GetEqualityContract() && EqualityComparer<DdlType>.Default.Equals(_ddlType, other._ddlType) && EqualityComparer<bool>.Default.Equals(_isEnabled, other._isEnabled) && EqualityComparer<string>.Default.Equals(_name, other._name) && EqualityComparer<ViewModel[]>.Default.Equals(_views, other._views) && EqualityComparer<ProcedureModel[]>.Default.Equals(_procedures, other._procedures) && EqualityComparer<FunctionModel[]>.Default.Equals(_functions, other._functions));
    }
    public DdlScript Clone()
    {
        return new DdlScript(this);
    }
}
