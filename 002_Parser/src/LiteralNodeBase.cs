/*
 * An abstract SQL expression base that stores a name passed at construction; SetName can replace
 * it later.
 */
using Parser.Base;

internal abstract class LiteralNodeBase : SqlExpression
{
    private string _name;

    protected LiteralNodeBase(string name, TextRange range)
        : base(range)
    {
        SetName(name);
    }

    internal string GetName()
    {
        return _name;
    }

    internal void SetName(string value)
    {
        this._name = value;
    }
}
