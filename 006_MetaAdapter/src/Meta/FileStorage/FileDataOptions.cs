/*
 * Holds options for reading file data: whether the first row holds column names, which is true
 * unless set otherwise, and a FileDataInferring setting.
 */
namespace Meta.FileStorage;

public record FileDataOptions
{
    /// <summary>
    /// Left at the enum's default value unless the two-argument constructor or the setter assigns
    /// it.
    /// </summary>
    private FileDataInferring fileDataInferring;
    private bool                columnNamesInFirstRow = true;

    public FileDataOptions()
    {
    }

    public FileDataOptions(bool columnNamesInFirstRow)
    {
        ColumnNamesInFirstRow = columnNamesInFirstRow;
    }

    public FileDataOptions(bool columnNamesInFirstRow, FileDataInferring fileDataInferring)
    {
        ColumnNamesInFirstRow = columnNamesInFirstRow;
        FileDataInferring     = fileDataInferring;
    }

    public bool ColumnNamesInFirstRow { get => columnNamesInFirstRow; set => columnNamesInFirstRow = value; }

    public FileDataInferring FileDataInferring { get => fileDataInferring; set => fileDataInferring = value; }
}
