/*
 * Base node for table clustering options. The constructor records the option type, which is
 * read-only afterwards, so each subclass passes a fixed ClusteringTableOptionType to identify
 * itself.
 */
namespace Parser.TSQL.FabricWarehouse.Ast;

public class ClusteringTableOption : AbstractSqlOption
{
    #region Constructors

    public ClusteringTableOption(Parser.TSQL.Base.ClusteringTableOptionType optionType, Parser.Base.TextRange textRange) : base(textRange)
    {
        OptionType = optionType;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Returns the type of the option.
    /// </summary>
    public Parser.TSQL.Base.ClusteringTableOptionType OptionType { get; }

    #endregion
}
