namespace Parser.Base.Interfaces.Ast;

/// <summary>
/// And interface that defines if the node is a DROP TABLE statement for example.
/// </summary>
public interface IDrop
{
    /// <summary>
    /// The name that is to be dropped.
    /// <para>It should be a concrete name, so can also return the FullName interface.</para>
    /// </summary>
    public IFullName? DeclaredName => null;
}
