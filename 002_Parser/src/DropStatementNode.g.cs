using System;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;
using OldBase = Parser.Teradata.Ast;

internal sealed class DropStatementNode : OldBase.Statement
{
    private DropObjectKind _DropObjectKind;
    private bool _IfExists;
    private OwnedList<IdentifierNode> _DropItems;
    private OwnedList<CollectStatisticsNode> _Modifiers;
    private OwnedList<DataTypeNode2> _Options;
    private QualifiedNameExpression _Name;
    private QualifiedNameExpression _Schema;
    private DataTypeNode2 _Option;
    private DataTypeNode2 _SecondOption;
    private QualifiedNameExpression _Owner;
    private IdentifierNode _DropItem;

    public DropStatementNode(TextRange textRange) : base(textRange) { }

    internal Parser.Omni.Ast.Statement ToOmniStatement()
    {
        if (Name == null) throw new NotImplementedException("Teradata DropTable omni emission requires at least one qualified name.");
        var names = new Parser.Omni.Ast.FullName[] { Name.ToOmniFullName() };
        return GetObjectKind() switch
        {
            DropObjectKind.Table or DropObjectKind.TemporaryTable =>
                new Parser.Omni.Ast.DropTable(TextRange) { Names = names },
            DropObjectKind.View =>
                new Parser.Omni.Ast.DropView(TextRange) { Names = names },
            DropObjectKind.Procedure =>
                new Parser.Omni.Ast.DropStatement(TextRange) { Names = names, What = Parser.Omni.DropWhat.Procedure },
            DropObjectKind.Function =>
                new Parser.Omni.Ast.DropStatement(TextRange) { Names = names, What = Parser.Omni.DropWhat.Function },
            DropObjectKind.Trigger =>
                new Parser.Omni.Ast.DropStatement(TextRange) { Names = names, What = Parser.Omni.DropWhat.Trigger },
            DropObjectKind.Database =>
                new Parser.Omni.Ast.DropStatement(TextRange) { Names = names, What = Parser.Omni.DropWhat.Database },
            DropObjectKind.Role =>
                new Parser.Omni.Ast.DropStatement(TextRange) { Names = names, What = Parser.Omni.DropWhat.Role },
            DropObjectKind.Index or DropObjectKind.JoinIndex or DropObjectKind.HashIndex =>
                new Parser.Omni.Ast.DropStatement(TextRange) { Names = names, What = Parser.Omni.DropWhat.Index },
            _ => throw new NotImplementedException($"Teradata DropTable omni conversion does not support {GetObjectKind()} owned by Bfb yet."),
        };
    }
    internal DropObjectKind GetObjectKind() => _DropObjectKind;
    internal void SetObjectKind(DropObjectKind dropObjectKind) { _DropObjectKind = dropObjectKind; }
    internal bool GetIfExists() => _IfExists;
    internal void SetIfExists(bool ifExists) { _IfExists = ifExists; }

    [Child] internal QualifiedNameExpression Name { get => _Name; set { _Name = value; value?.SetParentNode(this); } }
    [Child] internal QualifiedNameExpression Schema { get => _Schema; set { _Schema = value; value?.SetParentNode(this); } }
    [Child] internal DataTypeNode2 Option { get => _Option; set { _Option = value; value?.SetParentNode(this); } }
    [Child] internal DataTypeNode2 SecondOption { get => _SecondOption; set { _SecondOption = value; value?.SetParentNode(this); } }
    [Child] internal QualifiedNameExpression Owner { get => _Owner; set { _Owner = value; value?.SetParentNode(this); } }
    [Child] internal IdentifierNode DropItem { get => _DropItem; set { _DropItem = value; value?.SetParentNode(this); } }
    [Child] internal OwnedList<IdentifierNode> DropItems { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _DropItems ?? (_DropItems = new OwnedList<IdentifierNode>(this)); }
    [Child] internal OwnedList<CollectStatisticsNode> Modifiers { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _Modifiers ?? (_Modifiers = new OwnedList<CollectStatisticsNode>(this)); }
    [Child] internal OwnedList<DataTypeNode2> Options { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _Options ?? (_Options = new OwnedList<DataTypeNode2>(this)); }

    public override string NodeName => "DropTableStatement";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (Schema != null) visitor.Visit(Schema);
        if (Option != null) visitor.Visit(Option);
        if (SecondOption != null) visitor.Visit(SecondOption);
        if (Owner != null) visitor.Visit(Owner);
        if (DropItem != null) visitor.Visit(DropItem);
        if (DropItems != null)
        {
            var _loop_ = DropItems;
            foreach (var item in _loop_)
            {
                if (item != null) visitor.Visit(item);
            }
        }
        if (Modifiers != null)
        {
            var _loop_ = Modifiers;
            foreach (var item in _loop_)
            {
                if (item != null) visitor.Visit(item);
            }
        }
        if (Options != null)
        {
            var _loop_ = Options;
            foreach (var item in _loop_)
            {
                if (item != null) visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
