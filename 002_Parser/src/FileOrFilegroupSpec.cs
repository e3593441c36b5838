/*
 * Describes a TSQL file or filegroup specification as one or two expression parts plus a file type
 * stored as plain state. Traversal visits the first part and then the second, skipping unset ones,
 * and never visits the file type.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class FileOrFilegroupSpec : AstNode
{
	private FileOrFilegroupType _fileType;

	public FileOrFilegroupSpec(TextRange range) : base(range)
	{
	}

	internal FileOrFilegroupType GetFileType()
		=> _fileType;

	internal void SetFileType(FileOrFilegroupType fileType)
		=> _fileType = fileType;

	[Child]
	internal SqlExpression FirstPart
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression SecondPart
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322558925);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (FirstPart is not null) visitor.Visit(FirstPart);
		if (SecondPart is not null) visitor.Visit(SecondPart);
		base.AcceptChildren(ref visitor);
	}
}
