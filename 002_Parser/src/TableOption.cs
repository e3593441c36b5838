/*
 * One table option of a Teradata CREATE TABLE (FALLBACK, JOURNAL, CHECKSUM, FREESPACE,
 * DATABLOCKSIZE, MERGEBLOCKRATIO, BLOCKCOMPRESSION, MAP, LOG, ...). The node keeps which option it
 * is and whether NO came before it; the option's value stays in the source range.
 */
using Parser.Base;

internal sealed class TableOption : AstNode
{
    private Parser.Teradata.TableOptionType _optionType;
    private bool _isNegated;

    public TableOption(TextRange textRange) : base(textRange)
    {
    }

    internal Parser.Teradata.TableOptionType GetOptionType() => _optionType;

    internal void SetOptionType(Parser.Teradata.TableOptionType value) => _optionType = value;

    internal bool GetIsNegated() => _isNegated;

    internal void SetIsNegated(bool value) => _isNegated = value;

    public override string NodeName => nameof(TableOption);
}
