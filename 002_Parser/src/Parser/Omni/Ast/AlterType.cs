/*
 * Represents an ALTER TYPE statement in one of several forms: owner change, attribute rename,
 * schema move, rename, enum value rename or addition, or a list of attribute actions. Each form
 * has a static factory that builds the node and fills the properties that form uses. The flag and
 * scope fields have no public writer, so the factories set them through private setters. Every
 * StringLiteral, FullName and Identifier property parents its value to this node, and
 * AcceptChildren visits them, then each action item, then the base class's children.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
// ReSharper disable ForCanBeConvertedToForeach
// ReSharper disable LoopCanBeConvertedToQuery

namespace Parser.Omni.Ast;

public sealed class AlterType : Statement
{
    /// <summary>
    /// Mutable state written only by the private Set methods below, which only the factories in
    /// this class call.
    /// </summary>
    private OwnerScopeType _ownerScopeType;
    private readonly AlterTypeType _alterTypeType;
    private bool _cascade;
    private bool _restrict;
    private bool _ifNotExists;

    public AlterType(TextRange textRange) : base(textRange)
    {
    }

    [Child] public FullName Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public FullName OldName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Identifier OwnerName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public FullName NewName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public FullName NewSchema
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public StringLiteral NewEnumValue
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public StringLiteral AfterNeighborEnumValue
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public StringLiteral BeforeNeighborEnumValue
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public StringLiteral ExistingEnumValue
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public StringLiteral RenamedEnumValue
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public OwnerScopeType OwnerScope => _ownerScopeType;

    private void SetOwnerScopeType(OwnerScopeType value) => _ownerScopeType = value;

    public AlterTypeType Type => _alterTypeType;

    public bool Cascade => _cascade;

    private void SetCascade(bool flag) => _cascade = flag;

    public bool Restrict => _restrict;

    private void SetRestrict(bool flag) => _restrict = flag;

    public bool IfNotExists => _ifNotExists;

    /// <summary>
    /// Writes _ifNotExists, which the IfNotExists property reports. AddValue passes its ifNotExists
    /// argument here.
    /// </summary>
    private void SetIfExists(bool flag) => _ifNotExists = flag;

    /// <summary>
    /// Filled by TypeActions. Null entries are skipped when parenting and when visiting.
    /// </summary>
    [Child] public AlterTypeActionItem[]? Actions
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    /// <summary>
    /// The scope goes through SetOwnerScopeType because OwnerScope has no public writer. The owner
    /// name becomes a child parented to the new node.
    /// </summary>
    public static AlterType OwnerTo(
        FullName name,
        OwnerScopeType ownerScope,
        Identifier ownerName,
        AlterTypeType type,
        TextRange textRange)
    {
        var alterType = new AlterType(textRange) { OwnerName = ownerName };
        alterType.SetOwnerScopeType(ownerScope);
        return alterType;
    }

    /// <summary>
    /// Builds the attribute-rename form. The old and new names are parented through the
    /// initializer, and the RESTRICT and CASCADE flags go through private setters because they have
    /// no public writer.
    /// </summary>
    public static AlterType RenameAttribute(
        FullName name,
        FullName oldName,
        FullName newName,
        bool restrict,
        bool cascade,
        AlterTypeType type,
        TextRange textRange)
    {
        var alterType = new AlterType(textRange)
        {
            OldName = oldName,
            NewName = newName
        };

        alterType.SetRestrict(restrict);
        alterType.SetCascade(cascade);
        return alterType;
    }

    /// <summary>
    /// SetSchema and RenameTo each fill a single child through an object initializer, whose init
    /// accessor parents it to the new node.
    /// </summary>
    public static AlterType SetSchema(
        FullName name,
        FullName newSchema,
        AlterTypeType type,
        TextRange textRange)
        => new AlterType(textRange) { NewSchema = newSchema };

    public static AlterType RenameTo(
        FullName name,
        FullName newName,
        AlterTypeType type,
        TextRange textRange)
        => new AlterType(textRange) { NewName = newName };

    /// <summary>
    /// Holds the current enum label and its replacement as two literal children, visited existing
    /// value first.
    /// </summary>
    public static AlterType RenameValue(
        FullName name,
        StringLiteral existingEnumValue,
        StringLiteral renamedEnumValue,
        AlterTypeType type,
        TextRange textRange)
    {
        return new AlterType(textRange)
        {
            ExistingEnumValue = existingEnumValue,
            RenamedEnumValue = renamedEnumValue
        };
    }

    /// <summary>
    /// The neighbour values are optional. For example, with newEnumValue 'b',
    /// beforeNeighborEnumValue 'c' and a null after value, the node holds two literal children, and
    /// the visitor sees 'b' and then 'c'.
    /// </summary>
    public static AlterType AddValue(
        FullName name,
        bool ifNotExists,
        StringLiteral newEnumValue,
        StringLiteral? beforeNeighborEnumValue,
        StringLiteral? afterNeighborEnumValue,
        AlterTypeType type,
        TextRange textRange)
    {
        var alterType = new AlterType(textRange)
        {
            NewEnumValue = newEnumValue,
            BeforeNeighborEnumValue = beforeNeighborEnumValue,
            AfterNeighborEnumValue = afterNeighborEnumValue,
        };
        alterType.SetIfExists(ifNotExists);
        return alterType;
    }

    /// <summary>
    /// ToArray enumerates the sequence once and copies it, so later changes to the source do not
    /// reach the node. A null sequence makes ToArray throw ArgumentNullException.
    /// </summary>
    public static AlterType TypeActions(
        FullName name,
        IEnumerable<AlterTypeActionItem> actions,
        AlterTypeType type,
        TextRange textRange)
        => new AlterType(textRange) { Actions = actions.ToArray() };

    public override string NodeName => nameof(AlterType);

    /// <summary>
    /// Visits the children in declaration order, then each non-null action, then the base class's
    /// children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (OldName != null)
        {
            visitor.Visit(OldName);
        }

        if (OwnerName != null)
        {
            visitor.Visit(OwnerName);
        }

        if (NewName != null)
        {
            visitor.Visit(NewName);
        }

        if (NewSchema != null)
        {
            visitor.Visit(NewSchema);
        }

        if (NewEnumValue != null)
        {
            visitor.Visit(NewEnumValue);
        }

        if (AfterNeighborEnumValue != null)
        {
            visitor.Visit(AfterNeighborEnumValue);
        }

        if (BeforeNeighborEnumValue != null)
        {
            visitor.Visit(BeforeNeighborEnumValue);
        }

        if (ExistingEnumValue != null)
        {
            visitor.Visit(ExistingEnumValue);
        }

        if (RenamedEnumValue != null)
        {
            visitor.Visit(RenamedEnumValue);
        }

        if (Actions != null)
        {
            foreach (var c in Actions)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

public sealed class AlterTypeAction
{
}

/// <summary>
/// Base for a single attribute action. Derived classes inherit the attribute name child, the kind
/// and the CASCADE and RESTRICT flags, all given through init.
/// </summary>
public abstract class AlterTypeActionItem : AstNode
{
    private readonly bool _cascade;
    private readonly bool _restrict;
    private readonly AlterTypeAttributeItemType _type;

    protected AlterTypeActionItem(TextRange textRange) : base(textRange)
    {
    }

    [Child] public FullName AttributeName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public bool Cascade
    {
        get => _cascade;
        init => _cascade = value;
    }

    public bool Restrict
    {
        get => _restrict;
        init => _restrict = value;
    }

    public AlterTypeAttributeItemType Type
    {
        get => _type;
        init => _type = value;
    }

    /// <summary>
    /// Visits the attribute name, then the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (AttributeName != null)
        {
            visitor.Visit(AttributeName);
        }

        base.AcceptChildren(ref visitor);
    }
}
