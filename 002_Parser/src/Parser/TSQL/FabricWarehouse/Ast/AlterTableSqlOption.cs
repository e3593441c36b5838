/*
 * Base syntax-tree node for table-alteration options. The constructor stores the option type,
 * which is read-only afterwards, so each subclass fixes its kind by passing a constant. Options is
 * an optional list that starts null.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class AlterTableSqlOption : AbstractSqlOption
{
    #region Constructors

    public AlterTableSqlOption(Parser.TSQL.Base.AlterTableOptionType optionType, Parser.Base.TextRange textRange) : base(textRange)
    {
        OptionType = optionType;
    }

    #endregion

    #region Properties

    /// <summary>
    /// List of <see cref="SqlOption{T}"/> objects
    /// </summary>
    public List<SqlOption<Parser.TSQL.Base.AlterTableOptionType>>? Options { get; set; }

    /// <summary>
    /// Returns the type of the option.
    /// </summary>
    public Parser.TSQL.Base.AlterTableOptionType OptionType { get; }

    #endregion
}
