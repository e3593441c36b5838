/*
 * Links an object name to a file name literal. Both properties are internal with ordinary setters,
 * so only code in this assembly can set them and it may replace them later; each assignment
 * reparents the new child. AcceptChildren visits ObjectName, then FileName, then the base
 * children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class DirectoryObjectFile : AstNode
{
    public DirectoryObjectFile(TextRange textRange) 
        : base(textRange)
    {
    }

    [Child]
    internal Identifier? ObjectName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StringLiteral? FileName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "DIRECTORY OBJECT FILE";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ObjectName != null) visitor.Visit(ObjectName);
        if (FileName != null) visitor.Visit(FileName);
        base.AcceptChildren(ref visitor);
    }
}
