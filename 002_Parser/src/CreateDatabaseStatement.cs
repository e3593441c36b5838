/*
 * Holds a parsed CREATE DATABASE statement as a syntax-tree node. Each child setter stores the
 * node and makes this statement its parent; assigning null empties the slot and leaves the old
 * child's parent as it was. The option type is plain data with a getter and a setter, and visitors
 * never reach it. AcceptChildren visits the children that are set in a fixed order, then the
 * filestream option list, then the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class CreateDatabaseStatement : AstNode
{
    /// <summary>
    /// Read and written only through GetOptionType and SetOptionType, and not visited as a child.
    /// </summary>
    private CreateDatabaseOptionType optionType;

    /// <summary>
    /// Stays null until Options is first read.
    /// </summary>
    private OwnedList<FilestreamOptionNode> options;

    private SimpleName primaryFile;

    private NumericLiteral collation;

    private SimpleName logFile;

    private OnOffOptionNode attachOption;

    private OnOffOptionNode containmentOption;

    private OnOffOptionNode snapshotOption;

    private OnOffOptionNode terminationOption;

    private QuotedStringLiteral serviceOption;

    private OnOffOptionNode tailOption;

    [Child]
    internal SimpleName PrimaryFile
    {
        get
        {
            return primaryFile;
        }
        set
        {
            primaryFile = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral Collation
    {
        get
        {
            return collation;
        }
        set
        {
            collation = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName LogFile
    {
        get
        {
            return logFile;
        }
        set
        {
            logFile = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode AttachOption
    {
        get
        {
            return attachOption;
        }
        set
        {
            attachOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode ContainmentOption
    {
        get
        {
            return containmentOption;
        }
        set
        {
            containmentOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode SnapshotOption
    {
        get
        {
            return snapshotOption;
        }
        set
        {
            snapshotOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode TerminationOption
    {
        get
        {
            return terminationOption;
        }
        set
        {
            terminationOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral ServiceOption
    {
        get
        {
            return serviceOption;
        }
        set
        {
            serviceOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode TailOption
    {
        get
        {
            return tailOption;
        }
        set
        {
            tailOption = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// This getter never returns null: the first read creates an OwnedList owned by this node and
    /// stores it, so later reads see the same list. As a result, the null check in AcceptChildren
    /// always passes, and even a visit allocates the list.
    /// </summary>
    [Child]
    internal OwnedList<FilestreamOptionNode> Options
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return options ?? (options = new OwnedList<FilestreamOptionNode>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322484747);

    internal CreateDatabaseOptionType GetOptionType()
    {
        return optionType;
    }

    internal void SetOptionType(CreateDatabaseOptionType value)
    {
        optionType = value;
    }

    /// <summary>
    /// Visits the files and collation first, then the on/off options, the service string, the tail
    /// option, and each filestream option in list order. Null slots are skipped, so a statement
    /// without options visits only what was set, and reordering these calls changes the order every
    /// visitor sees.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PrimaryFile != null)
        {
            visitor.Visit(PrimaryFile);
        }
        if (Collation != null)
        {
            visitor.Visit(Collation);
        }
        if (LogFile != null)
        {
            visitor.Visit(LogFile);
        }
        if (AttachOption != null)
        {
            visitor.Visit(AttachOption);
        }
        if (ContainmentOption != null)
        {
            visitor.Visit(ContainmentOption);
        }
        if (SnapshotOption != null)
        {
            visitor.Visit(SnapshotOption);
        }
        if (TerminationOption != null)
        {
            visitor.Visit(TerminationOption);
        }
        if (ServiceOption != null)
        {
            visitor.Visit(ServiceOption);
        }
        if (TailOption != null)
        {
            visitor.Visit(TailOption);
        }
        if (Options != null)
        {
            // Null entries in the list are skipped rather than passed to the visitor.
            foreach (FilestreamOptionNode item in Options)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        // Base children come last, after every child of this node.
        base.AcceptChildren(ref visitor);
    }

    public CreateDatabaseStatement(TextRange textRange)
        : base(textRange)
    {
    }
}
