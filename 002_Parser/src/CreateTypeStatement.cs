/*
 * Represents a statement that creates a type and also serves as an object declaration: it exposes
 * its Name as the declared name, reports the metadata kind Type, and takes its context info from
 * that name. Each single child links back to this node as its parent when assigned. The three
 * lists are created on first read with this node as owner. Visitors walk every child in
 * declaration order, then the base class's children.
 */
using System.Runtime.CompilerServices;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;

internal sealed class CreateTypeStatement(TextRange range) : Parser.Db2.Ast.Statement(range), ICreateType, IObjectDeclaration, IStatement
{
    /// <summary>
    /// Assigning a node sets its parent to this statement; assigning null only empties the slot,
    /// and the replaced node keeps whatever parent it had.
    /// </summary>
    [Child] internal QualifiedName2? Name { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal DataTypeNode? Body { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal QualifiedName2? Schema { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal QualifiedName2? Owner { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal QualifiedName2? Tablespace { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal OwnedList<FilteredSourceNode> Columns { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => field ??= new(this); }
    [Child] internal OwnedList<FlaggedQuery> Constraints { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => field ??= new(this); }
    [Child] internal OwnedList<TypeMember> Indexes { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => field ??= new(this); }

    /// <summary>
    /// Name must be set before DeclaredName or Info is read: the ! only silences the null warning,
    /// so with no Name, Info dereferences null and throws.
    /// </summary>
    public IFullName DeclaredName => Name!;
    public MetadataObjectType ObjectType => MetadataObjectType.Type;

    public ContextInfo Info => DeclaredName.Info;

    public override string NodeName => StringResolver.GetString(-322514690);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (Body != null) visitor.Visit(Body);
        if (Schema != null) visitor.Visit(Schema);
        if (Owner != null) visitor.Visit(Owner);
        if (Tablespace != null) visitor.Visit(Tablespace);
        foreach (var column in Columns)
        {
            if (column != null) visitor.Visit(column);
        }
        foreach (var constraint in Constraints)
        {
            if (constraint != null) visitor.Visit(constraint);
        }
        foreach (var index in Indexes)
        {
            if (index != null) visitor.Visit(index);
        }
        base.AcceptChildren(ref visitor);
    }
}
