/*
 * Declares a text-file column that adds nothing to the base table column.
 */
namespace Meta
{
    public class TextFileColumn : Model.TableColumn
    {
    }
}
