/*
 * A Db2 DROP: the kind of object, its name, and the extra parts some kinds take (parameter types of a routine). CreateDropStatement turns the kinds that have a neutral counterpart into an Omni DropStatement.
 */
using Parser.Base;
using Parser.Db2;

internal sealed class DropObjectStatement : Parser.Db2.Ast.Statement
{
    private DropObjectKind _objectKind;
    private QualifiedName2 _primaryName;
    private OwnedList<DataTypeNode> _extras;

    public DropObjectStatement(TextRange range) : base(range)
    {
    }

    internal DropObjectKind GetObjectKind() => _objectKind;

    internal void SetObjectKind(DropObjectKind value) => _objectKind = value;

    [Child]
    internal QualifiedName2 PrimaryName
    {
        get => _primaryName;
        set
        {
            _primaryName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<DataTypeNode> Extras => _extras ??= new OwnedList<DataTypeNode>(this);

    /// <summary>
    /// Kinds with no neutral counterpart throw, and the statement base reports them by node name.
    /// </summary>
    internal Parser.Omni.Ast.DropStatement CreateDropStatement()
    {
        var what = GetObjectKind() switch
        {
            DropObjectKind.Table => Parser.Omni.DropWhat.Table,
            DropObjectKind.View => Parser.Omni.DropWhat.View,
            DropObjectKind.Procedure => Parser.Omni.DropWhat.Procedure,
            DropObjectKind.Function or DropObjectKind.SpecificFunction => Parser.Omni.DropWhat.Function,
            DropObjectKind.Trigger => Parser.Omni.DropWhat.Trigger,
            DropObjectKind.Index => Parser.Omni.DropWhat.Index,
            DropObjectKind.Role => Parser.Omni.DropWhat.Role,
            DropObjectKind.Alias or DropObjectKind.Synonym => Parser.Omni.DropWhat.Synonym,
            DropObjectKind.Database => Parser.Omni.DropWhat.Database,
            var kind => throw new NotImplementedException($"DROP {kind}"),
        };

        return new Parser.Omni.Ast.DropStatement(TextRange)
        {
            What = what,
            Names = [PrimaryName.ToOmniFullName()],
        };
    }

    public override string NodeName => nameof(DropObjectStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PrimaryName != null)
            visitor.Visit(PrimaryName);
        foreach (var item in Extras)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
