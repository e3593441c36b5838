/*
 * Holds a table mapping's expression, target name and old creation command text. The expression
 * and description are set through method pairs, and TargetName is init-only. PrintMembers shapes
 * the record's generated ToString.
 */
using System.Runtime.CompilerServices;
using System.Text;

public sealed record TableMapping2
{
    private string m_expression;
    private readonly string m_targetName;
    private string m_oldCreationCommandText;

    public TableMapping2()
    {
        
    }

    public string GetName()
    {
        return m_expression;
    }

    public void SetName(string value)
    {
        m_expression = value;
    }

    public string TargetName
    {
        get => m_targetName;
        init => m_targetName = value;
    }

    public string GetDescription()
    {
        return m_oldCreationCommandText;
    }

    public void SetDescription(string value)
    {
        m_oldCreationCommandText = value;
    }

    /// <summary>
    /// Record ToString calls this, and returning true tells it members were written. GetName's
    /// value is labelled "Expression" and GetDescription's value is labelled
    /// "OldCreationCommandText".
    /// </summary>
    private bool PrintMembers(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append("Expression");
        builder.Append(" = ");
        builder.Append(GetName());
        builder.Append(", ");
        builder.Append(nameof(TargetName));
        builder.Append(" = ");
        builder.Append(TargetName);
        builder.Append(", ");
        builder.Append("OldCreationCommandText");
        builder.Append(" = ");
        builder.Append(GetDescription());
        return true;
    }
}
