/*
 * Defines three syntax tree nodes that keep their children in private fields and expose them
 * through setters that make this node the parent of each incoming node. Each node's AcceptChildren
 * passes its non-null children to a visitor in a fixed order, then calls the base class for
 * whatever that class holds. The comment node also stores a comment type and, through
 * ToOmniComment, builds the shared cross-dialect Comment node from its Alias literal and that
 * type. The flag clause keeps a boolean outside the child traversal, and the sequence node exposes
 * its name and object kind through declaration interfaces.
 */
using System;
using System.Runtime.CompilerServices;
using Meta;
using Parser.Base;
using Parser.Base.Interfaces.Ast;

/// <summary>
/// Node for a comment statement with up to 36 qualified-name slots, several single-child slots and
/// a list, all optional. Only Alias and the comment type feed ToOmniComment; every other slot is
/// reached only through traversal.
/// </summary>
internal sealed class CommentStatement : Parser.Db2.Ast.Statement
{
    /// <summary>
    /// The kind of object the comment targets. It is plain data, not a child, so AcceptChildren
    /// never visits it. It holds the enum's default value until SetCommentType runs.
    /// </summary>
    private Parser.Db2.CommentType _comment;
    /// <summary>
    /// Created lazily by the Items getter, so it stays null until that getter is first read.
    /// </summary>
    private OwnedList<ListItem> _items;
    private AliasNode _annotation;
    /// <summary>
    /// Part1 to Part36 are independent slots. Nothing here requires them to be filled in order, and
    /// a traversal visits only the non-null ones, in ascending number.
    /// </summary>
    private QualifiedName2 _part1;
    private QualifiedName2 _part2;
    private QualifiedName2 _part3;
    private QualifiedName2 _part4;
    private QualifiedName2 _part5;
    private QualifiedName2 _part6;
    private QualifiedName2 _part7;
    private QualifiedName2 _part8;
    private QualifiedName2 _part9;
    private QualifiedName2 _part10;
    private QualifiedName2 _part11;
    private QualifiedName2 _part12;
    private QualifiedName2 _part13;
    private QualifiedName2 _part14;
    private QualifiedName2 _part15;
    private QualifiedName2 _part16;
    private QualifiedName2 _part17;
    private QualifiedName2 _part18;
    private QualifiedName2 _part19;
    private QualifiedName2 _part20;
    private QualifiedName2 _part21;
    private QualifiedName2 _part22;
    private QualifiedName2 _part23;
    private QualifiedName2 _part24;
    private QualifiedName2 _part25;
    private QualifiedName2 _part26;
    private QualifiedName2 _part27;
    private QualifiedName2 _part28;
    private QualifiedName2 _part29;
    private QualifiedName2 _part30;
    private QualifiedName2 _part31;
    private QualifiedName2 _part32;
    private QualifiedName2 _part33;
    private QualifiedName2 _part34;
    private QualifiedName2 _part35;
    private QualifiedName2 _part36;
    private FunctionCallNode _clause;
    private ProcedureDesignatorNode _modifier;
    private BinaryPairNode _reference;
    private StringLiteralNode _identifier;
    private StringLiteralNode _alias;

    /// <summary>
    /// Records only the source range. Every child and the comment type start unset and are filled
    /// afterwards through the setters.
    /// </summary>
    public CommentStatement(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Builds a new cross-dialect Comment with the same source range, copies the comment text and
    /// translates the comment type. Part1 to Part36, Items and the other child slots are not
    /// carried into the result.
    /// </summary>
    internal Parser.Omni.Ast.Comment ToOmniComment()
    {
        // One-to-one translation of each listed enum member. Kinds shared across dialects map to
        // the member of the same name, for example Column to Column. Kinds with no shared
        // counterpart map to a member with the Db2Only suffix, for example Mask to MaskDb2Only.
        // Invalid passes through as Invalid instead of being rejected. Any value outside the
        // listed members, such as an integer cast to the enum, throws ArgumentOutOfRangeException
        // naming Comment. A member added to the source enum without an arm here makes conversion
        // of that kind throw.
        var t = GetCommentType() switch
        {
            Parser.Db2.CommentType.Invalid => Parser.Omni.CommentType.Invalid,
            Parser.Db2.CommentType.Alias => Parser.Omni.CommentType.AliasDb2Only,
            Parser.Db2.CommentType.AuditPolicy => Parser.Omni.CommentType.AuditPolicyDb2Only,
            Parser.Db2.CommentType.Column => Parser.Omni.CommentType.Column,
            Parser.Db2.CommentType.Constraint => Parser.Omni.CommentType.Constraint,
            Parser.Db2.CommentType.TrustedContext => Parser.Omni.CommentType.TrustedContextDb2Only,
            Parser.Db2.CommentType.Function => Parser.Omni.CommentType.Function,
            Parser.Db2.CommentType.FunctionMapping => Parser.Omni.CommentType.FunctionMappingDb2Only,
            Parser.Db2.CommentType.HistogramTemplate => Parser.Omni.CommentType.HistogramTemplateDb2Only,
            Parser.Db2.CommentType.Index => Parser.Omni.CommentType.Index,
            Parser.Db2.CommentType.Mask => Parser.Omni.CommentType.MaskDb2Only,
            Parser.Db2.CommentType.Module => Parser.Omni.CommentType.ModuleDb2Only,
            Parser.Db2.CommentType.Nick => Parser.Omni.CommentType.NickDb2Only,
            Parser.Db2.CommentType.Package => Parser.Omni.CommentType.Package,
            Parser.Db2.CommentType.PartitionGroup => Parser.Omni.CommentType.PartitionGroupDb2Only,
            Parser.Db2.CommentType.Permission => Parser.Omni.CommentType.PermissionDb2Only,
            Parser.Db2.CommentType.Procedure => Parser.Omni.CommentType.Procedure,
            Parser.Db2.CommentType.Role => Parser.Omni.CommentType.Role,
            Parser.Db2.CommentType.Schema => Parser.Omni.CommentType.Schema,
            Parser.Db2.CommentType.SecurityLabel => Parser.Omni.CommentType.SecurityLabelDb2Only,
            Parser.Db2.CommentType.SecurityLabelComponent => Parser.Omni.CommentType.SecurityLabelComponentDb2Only,
            Parser.Db2.CommentType.SecurityPolicy => Parser.Omni.CommentType.SecurityPolicyDb2Only,
            Parser.Db2.CommentType.Sequence => Parser.Omni.CommentType.Sequence,
            Parser.Db2.CommentType.Server => Parser.Omni.CommentType.Server,
            Parser.Db2.CommentType.ServerOption => Parser.Omni.CommentType.ServerOptionDb2Only,
            Parser.Db2.CommentType.ServerOptionRemoteServer => Parser.Omni.CommentType.ServerOptionRemoteServerDb2Only,
            Parser.Db2.CommentType.ServiceClass => Parser.Omni.CommentType.ServiceClassDb2Only,
            Parser.Db2.CommentType.StorageGroup => Parser.Omni.CommentType.StorageGroupDb2Only,
            Parser.Db2.CommentType.Table => Parser.Omni.CommentType.Table,
            Parser.Db2.CommentType.TableColumns => Parser.Omni.CommentType.TableColumns,
            Parser.Db2.CommentType.Tablespace => Parser.Omni.CommentType.Tablespace,
            Parser.Db2.CommentType.Threshold => Parser.Omni.CommentType.ThresholdDb2Only,
            Parser.Db2.CommentType.Trigger => Parser.Omni.CommentType.Trigger,
            Parser.Db2.CommentType.Type => Parser.Omni.CommentType.Type,
            Parser.Db2.CommentType.TypeMapping => Parser.Omni.CommentType.TypeMappingDb2Only,
            Parser.Db2.CommentType.UsageList => Parser.Omni.CommentType.UsageListDb2Only,
            Parser.Db2.CommentType.Variable => Parser.Omni.CommentType.Variable,
            Parser.Db2.CommentType.VersionId => Parser.Omni.CommentType.VersionIdDb2Only,
            Parser.Db2.CommentType.WorkActionSet => Parser.Omni.CommentType.WorkActionSetDb2Only,
            Parser.Db2.CommentType.WorkClassSet => Parser.Omni.CommentType.WorkClassSetDb2Only,
            Parser.Db2.CommentType.Workload => Parser.Omni.CommentType.WorkloadDb2Only,
            Parser.Db2.CommentType.Wrapper => Parser.Omni.CommentType.WrapperDb2Only,
            Parser.Db2.CommentType.XsrObject => Parser.Omni.CommentType.XsrObjectDb2Only,
            _ => throw new ArgumentOutOfRangeException("Comment", GetCommentType(), null)
        };
        // The comment text comes from the Alias literal, not from Identifier.
        return new Parser.Omni.Ast.Comment(TextRange)
        {
            CommentLiteral = Alias.ToOmniStringLiteral(),
            Type = t
        };
    }

    /// <summary>
    /// The getter for _comment. ToOmniComment reads the value through it for the switch and again
    /// for the value reported in the exception.
    /// </summary>
    internal Parser.Db2.CommentType GetCommentType()
    {
        return _comment;
    }

    /// <summary>
    /// Plain assignment with no validation. An unlisted value is accepted here and rejected only
    /// later, by ToOmniComment.
    /// </summary>
    internal void SetCommentType(Parser.Db2.CommentType value)
    {
        _comment = value;
    }

    /// <summary>
    /// Each child setter stores the value and then makes this node its parent. Assigning null only
    /// clears the slot.
    /// </summary>
    [Child]
    internal AliasNode Annotation
    {
        get => _annotation;
        set
        {
            _annotation = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The Part setters follow the same store-then-reparent pattern, each written on one line.
    /// </summary>
    [Child]
    internal QualifiedName2 Part1
    {
        get => _part1;
        set { _part1 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part2
    {
        get => _part2;
        set { _part2 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part3
    {
        get => _part3;
        set { _part3 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part4
    {
        get => _part4;
        set { _part4 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part5
    {
        get => _part5;
        set { _part5 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part6
    {
        get => _part6;
        set { _part6 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part7
    {
        get => _part7;
        set { _part7 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part8
    {
        get => _part8;
        set { _part8 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part9
    {
        get => _part9;
        set { _part9 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part10
    {
        get => _part10;
        set { _part10 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part11
    {
        get => _part11;
        set { _part11 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part12
    {
        get => _part12;
        set { _part12 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part13
    {
        get => _part13;
        set { _part13 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part14
    {
        get => _part14;
        set { _part14 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part15
    {
        get => _part15;
        set { _part15 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part16
    {
        get => _part16;
        set { _part16 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part17
    {
        get => _part17;
        set { _part17 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part18
    {
        get => _part18;
        set { _part18 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part19
    {
        get => _part19;
        set { _part19 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part20
    {
        get => _part20;
        set { _part20 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part21
    {
        get => _part21;
        set { _part21 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part22
    {
        get => _part22;
        set { _part22 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part23
    {
        get => _part23;
        set { _part23 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part24
    {
        get => _part24;
        set { _part24 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part25
    {
        get => _part25;
        set { _part25 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part26
    {
        get => _part26;
        set { _part26 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part27
    {
        get => _part27;
        set { _part27 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part28
    {
        get => _part28;
        set { _part28 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part29
    {
        get => _part29;
        set { _part29 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part30
    {
        get => _part30;
        set { _part30 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part31
    {
        get => _part31;
        set { _part31 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part32
    {
        get => _part32;
        set { _part32 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part33
    {
        get => _part33;
        set { _part33 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part34
    {
        get => _part34;
        set { _part34 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part35
    {
        get => _part35;
        set { _part35 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QualifiedName2 Part36
    {
        get => _part36;
        set { _part36 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FunctionCallNode Clause
    {
        get => _clause;
        set
        {
            _clause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ProcedureDesignatorNode Modifier
    {
        get => _modifier;
        set
        {
            _modifier = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal BinaryPairNode Reference
    {
        get => _reference;
        set
        {
            _reference = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StringLiteralNode Identifier
    {
        get => _identifier;
        set
        {
            _identifier = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StringLiteralNode Alias
    {
        get => _alias;
        set
        {
            _alias = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Get-only, so callers add to the returned list instead of replacing it. The list is
    /// constructed with this node as its owner.
    /// </summary>
    [Child]
    internal OwnedList<ListItem> Items
    {
        // The ??= creates the list on the first read and returns that same instance afterwards, so
        // this getter never yields null.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<ListItem>(this);
    }

    /// <summary>
    /// Name string this node type reports.
    /// </summary>
    public override string NodeName => "SapCommentOn";

    /// <summary>
    /// Visits children in a fixed order: Annotation, Part1 through Part36, Clause, Modifier,
    /// Reference, Identifier, Alias, each Items entry, and last whatever the base class visits.
    /// Reordering these blocks changes the order every visitor sees.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Each slot is optional. The null checks skip empty slots, so the visitor only ever
        // receives actual nodes.
        if (Annotation is not null)
        {
            visitor.Visit(Annotation);
        }
        if (Part1 is not null)
        {
            visitor.Visit(Part1);
        }
        if (Part2 is not null)
        {
            visitor.Visit(Part2);
        }
        if (Part3 is not null)
        {
            visitor.Visit(Part3);
        }
        if (Part4 is not null)
        {
            visitor.Visit(Part4);
        }
        if (Part5 is not null)
        {
            visitor.Visit(Part5);
        }
        if (Part6 is not null)
        {
            visitor.Visit(Part6);
        }
        if (Part7 is not null)
        {
            visitor.Visit(Part7);
        }
        if (Part8 is not null)
        {
            visitor.Visit(Part8);
        }
        if (Part9 is not null)
        {
            visitor.Visit(Part9);
        }
        if (Part10 is not null)
        {
            visitor.Visit(Part10);
        }
        if (Part11 is not null)
        {
            visitor.Visit(Part11);
        }
        if (Part12 is not null)
        {
            visitor.Visit(Part12);
        }
        if (Part13 is not null)
        {
            visitor.Visit(Part13);
        }
        if (Part14 is not null)
        {
            visitor.Visit(Part14);
        }
        if (Part15 is not null)
        {
            visitor.Visit(Part15);
        }
        if (Part16 is not null)
        {
            visitor.Visit(Part16);
        }
        if (Part17 is not null)
        {
            visitor.Visit(Part17);
        }
        if (Part18 is not null)
        {
            visitor.Visit(Part18);
        }
        if (Part19 is not null)
        {
            visitor.Visit(Part19);
        }
        if (Part20 is not null)
        {
            visitor.Visit(Part20);
        }
        if (Part21 is not null)
        {
            visitor.Visit(Part21);
        }
        if (Part22 is not null)
        {
            visitor.Visit(Part22);
        }
        if (Part23 is not null)
        {
            visitor.Visit(Part23);
        }
        if (Part24 is not null)
        {
            visitor.Visit(Part24);
        }
        if (Part25 is not null)
        {
            visitor.Visit(Part25);
        }
        if (Part26 is not null)
        {
            visitor.Visit(Part26);
        }
        if (Part27 is not null)
        {
            visitor.Visit(Part27);
        }
        if (Part28 is not null)
        {
            visitor.Visit(Part28);
        }
        if (Part29 is not null)
        {
            visitor.Visit(Part29);
        }
        if (Part30 is not null)
        {
            visitor.Visit(Part30);
        }
        if (Part31 is not null)
        {
            visitor.Visit(Part31);
        }
        if (Part32 is not null)
        {
            visitor.Visit(Part32);
        }
        if (Part33 is not null)
        {
            visitor.Visit(Part33);
        }
        if (Part34 is not null)
        {
            visitor.Visit(Part34);
        }
        if (Part35 is not null)
        {
            visitor.Visit(Part35);
        }
        if (Part36 is not null)
        {
            visitor.Visit(Part36);
        }
        // The single-child slots follow all Part slots, in the same order as their property
        // declarations.
        if (Clause is not null)
        {
            visitor.Visit(Clause);
        }
        if (Modifier is not null)
        {
            visitor.Visit(Modifier);
        }
        if (Reference is not null)
        {
            visitor.Visit(Reference);
        }
        if (Identifier is not null)
        {
            visitor.Visit(Identifier);
        }
        if (Alias is not null)
        {
            visitor.Visit(Alias);
        }
        // Items goes through the lazy getter, so this check always passes. The first traversal of
        // a node that had no list allocates an empty one.
        if (Items is not null)
        {
            foreach (var item in Items)
            {
                // Null entries inside the list are skipped one by one, so the visitor is never
                // handed a null.
                if (item is not null)
                {
                    visitor.Visit(item);
                }
            }
        }
        // Base-class children are visited last, after every child declared here.
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Table constraint node holding an on/off flag and one optional name. Its NodeName reports it as a
/// catalog options clause.
/// </summary>
internal sealed class FlagStatement : TableConstraintNode
{

    /// <summary>
    /// Plain data, not a child, so AcceptChildren never visits it. It is false until SetIsEnabled
    /// is called.
    /// </summary>
    private bool _isEnabled;
    private SimpleName _value;
    public FlagStatement(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Getter and setter pair over _isEnabled, with no side effects.
    /// </summary>
    internal bool GetIsEnabled()
    {
        return _isEnabled;
    }

    internal void SetIsEnabled(bool value)
    {
        _isEnabled = value;
    }

    /// <summary>
    /// Stores the name and makes this node its parent when the name is not null.
    /// </summary>
    [Child]
    internal SimpleName Value
    {
        get => _value;
        set
        {
            _value = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "CatalogOptionsClause";

    /// <summary>
    /// Visits Value when it is present, then the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value is not null)
        {
            visitor.Visit(Value);
        }
        base.AcceptChildren(ref visitor);
    }
}
/// <summary>
/// Sequence creation node in the Parser.TSQL.Base statement hierarchy. It also implements the
/// declaration interfaces, so code working through IObjectDeclaration or ICreateSequence can read
/// its name and kind without knowing this type.
/// </summary>
internal sealed class CreateSequenceStatement2 : Parser.TSQL.Base.Ast.Statement, IObjectDeclaration, ICreateSequence
{
    /// <summary>
    /// Sequence options, created lazily by OptionList.
    /// </summary>
    private OwnedList<SequenceOptions> _options;
    /// <summary>
    /// Backs SequenceName and, through DeclaredName, the declared name.
    /// </summary>
    private FullyQualifiedNameNode _name;
    /// <summary>
    /// The sequence's data type, exposed through the property named Options, not through
    /// OptionList.
    /// </summary>
    private DataTypeReference _dataType;

    public CreateSequenceStatement2(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Reparents the incoming name node. DeclaredName reads this same field, so changing the name
    /// here also changes the declared name.
    /// </summary>
    [Child]
    internal FullyQualifiedNameNode SequenceName
    {
        get => _name;
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Holds the data type stored in _dataType; the sequence options are held in OptionList.
    /// </summary>
    [Child]
    internal DataTypeReference Options
    {
        get => _dataType;
        set
        {
            _dataType = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Same lazy pattern as CommentStatement.Items: the list is created with this node as owner on
    /// the first read and is never null afterwards.
    /// </summary>
    [Child]
    internal OwnedList<SequenceOptions> OptionList
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _options ??= new OwnedList<SequenceOptions>(this);
    }

    /// <summary>
    /// Name string this node type reports. It differs from the class name.
    /// </summary>
    public override string NodeName => "SapCreateSequenceStatement";
    /// <summary>
    /// Returns the name node directly, so it is null while SequenceName is unset.
    /// </summary>
    public IFullName DeclaredName => SequenceName;
    /// <summary>
    /// Every instance reports the Sequence object type, whatever children it holds.
    /// </summary>
    public MetadataObjectType ObjectType => MetadataObjectType.Sequence;

    /// <summary>
    /// Visits the name, then the data type, then each non-null option in list order, then the base
    /// class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (SequenceName is not null)
        {
            visitor.Visit(SequenceName);
        }
        if (Options is not null)
        {
            visitor.Visit(Options);
        }
        // OptionList's getter allocates on first access, so this check always passes and a
        // traversal can create an empty list.
        if (OptionList is not null)
        {
            foreach (var item in OptionList)
            {
                if (item is not null)
                {
                    visitor.Visit(item);
                }
            }
        }
        // Base-class children are visited after the name, the data type and all options.
        base.AcceptChildren(ref visitor);
    }
}
