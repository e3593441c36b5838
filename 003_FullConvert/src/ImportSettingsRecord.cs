/*
 * Wraps a single DataImportSettings in a record. Its ToString prints only the settings' own text,
 * with no member name.
 */
using System.Runtime.CompilerServices;
using System.Text;
using MetaAdapter.Base.Import;

public sealed record ImportSettingsRecord
{
    private DataImportSettings m_settings;

    public ImportSettingsRecord()
    {
    }

    public DataImportSettings GetSettings()
    {
        return m_settings;
    }

    public void SetSettings(DataImportSettings value)
    {
        m_settings = value;
    }

    private bool PrintMembers(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(GetSettings());
        return true;
    }
}
