/*
 * Prints parsed statements of this dialect back as script text by extending the base StringOutput
 * printer. PrintStatement sends procedure, table, index and alter-column nodes to the printers
 * here and leaves every other statement to the base class. PrintNode does the same for the
 * approximate-percentile function. All output goes through inherited keyword, identifier,
 * punctuation and indentation helpers that append to one shared builder, so each printer depends
 * on the position and indent level the previous one left. StatementToString and ScriptStatements
 * create a new printer for each call.
 */
namespace Parser.TSQL.Sybase
{
  using System.Linq;
  using Parser.Base;
  using Parser.Base.Interfaces.Ast;

  public class StringOutput : Base.StringOutput
  {
    /// <summary>
    /// Chooses by the node's runtime type. A CreateTableStatement4 is printed with includeHeader
    /// true, so column entries that carry only Options are printed as table constraints.
    /// PrintCreateStatement passes false and leaves those entries out.
    /// </summary>
    protected override void PrintStatement(AstNode stmt)
    {
      switch (stmt)
      {
        case ProcedureDefinition2 procedure:
          PrintProcedureDefinition(procedure);
          break;
        case CreateTableStatement4 createTableStmt:
          PrintCreateTable(createTableStmt, true);
          break;
        case IndexDefinition3 createIndexStmt:
          PrintCreateIndex(createIndexStmt);
          break;
        case AlterColumnStatement alterColumn:
          PrintAlterColumn(alterColumn);
          break;
        // An ALTER TABLE read as text (no alter type, no table name) prints nothing.
        case AlterTableStatement3 alterTable when alterTable.GetAlterType() == Base.AlterTableType.Invalid:
          break;
        default:
          base.PrintStatement(stmt);
          break;
      }
    }

    /// <summary>
    /// The cast means an expression that is not a SqlExpression throws InvalidCastException instead
    /// of printing.
    /// </summary>
    public override void PrintExpression(IExpression expression)
    {
      PrintNode((SqlExpression)expression);
    }

    /// <summary>
    /// Prints a table with includeHeader false, so ListItemPrinter drops entries that carry only
    /// Options, and column definitions get false as their flag.
    /// </summary>
    internal void PrintCreateStatement(CreateTableStatement4 createTableStmt)
    {
      PrintCreateTable(createTableStmt, false);
    }

    /// <summary>
    /// Catches ApproxPercentileFunction before the base printer so the dialect form below is used.
    /// Every other node falls through unchanged.
    /// </summary>
    internal override void PrintNode(SqlExpression node)
    {
      if (node is ApproxPercentileFunction approxPercentile)
      {
        PrintApproxPercentileFunction(approxPercentile);
        return;
      }

      base.PrintNode(node);
    }

    /// <summary>
    /// Writes the type name, then an optional tail, then an optional numeric pair. For an XML type
    /// with a SecondName, the parentheses hold that name, prefixed by one of two keywords.
    /// GetFlagOne is checked first and wins when both flags are set. For a table type with columns,
    /// each column is printed inside an indented block. FirstChild alone prints one parenthesized
    /// value, and with SecondChild set it prints two values separated by a comma.
    /// </summary>
    internal void PrintDataTypeDefinition(DataTypeSpec spec)
    {
      Keyword(spec.GetTypeName());
      var dataType = spec.GetDataType();
      if (dataType != Base.DataType.Table)
      {
        if (dataType == Base.DataType.Xml && spec.SecondName != null)
        {
          PrintOpenParen();
          if (spec.GetFlagOne())
          {
            KeywordSpace(StringResolver.GetString(-322596829));
          }
          else if (spec.GetFlagTwo())
          {
            KeywordSpace(StringResolver.GetString(-322596782));
          }
          WriteMultiPartName(spec.SecondName);
          PrintCloseParen();
        }
      }
      else if (spec.Columns.Any)
      {
        PrintOpenParen();
        BeginIndentedBlock();
        foreach (TableColumnDefinition column in spec.Columns)
        {
          // DefaultValue takes precedence: Options is cast to ProcedureStatement and printed as a
          // table constraint only when DefaultValue is null. An entry with neither still gets the
          // line ending and new line.
          if (column.DefaultValue != null)
          {
            PrintColumnDefinition(column.DefaultValue, true);
          }
          else if (column.Options != null)
          {
            PrintTableConstraint((ProcedureStatement)column.Options);
          }
          EndStatementLine();
          NewLine();
        }
        TrimPosition();
        PrintCloseParen();
        DecreaseLevel();
      }

      if (spec.FirstChild != null)
      {
        PrintOpenParen();
        WriteNumericValue(spec.FirstChild);
        if (spec.SecondChild != null)
        {
          Comma();
          WriteNumericValue(spec.SecondChild);
        }
        PrintCloseParen();
      }
    }

    /// <summary>
    /// Writes two resolved keywords and the table name, then the parenthesized column list, then
    /// optional Schema and Options clauses. The ListItemPrinter carries includeHeader and this
    /// printer into the filter and the per-item callback, because both are passed as method groups.
    /// </summary>
    private void PrintCreateTable(CreateTableStatement4 createTableStmt, bool includeHeader)
    {
      var printer = new ListItemPrinter();
      printer.includeHeader = includeHeader;
      printer.owner = this;

      KeywordSpace(StringResolver.GetString(-322467290));
      KeywordSpace(StringResolver.GetString(-322534166));
      WriteMultiPartNameWithSpace(createTableStmt.Name);
      PrintOpenParen();
      BeginIndentedBlock();
      if (createTableStmt.Columns.Any)
      {
        // Entries rejected by IsPrintableItem are filtered out first, so they never reach
        // PrintItem.
        PrintCommaSeparatedList<TableColumnDefinition>(createTableStmt.Columns.Where<TableColumnDefinition>(printer.IsPrintableItem), printer.PrintItem, false);
      }
      EndIndentedBlock();
      PrintCloseParen();

      // A line break is written here, and PrintPairNode writes another before its keyword when
      // Second is set. When Second is null, only this line break appears.
      if (createTableStmt.Schema != null)
      {
        NewLine();
        PrintPairNode(createTableStmt.Schema);
      }

      if (createTableStmt.Options != null)
      {
        NewLine();
        PrintNameClause(createTableStmt.Options);
      }
    }

    /// <summary>
    /// Writes one resolved keyword followed by the node's Reference identifier.
    /// </summary>
    private void PrintNameClause(NameNode node)
    {
      KeywordSpace(StringResolver.GetString(-322568420));
      PrintIdentifier(node.Reference);
    }

    /// <summary>
    /// Prints nothing when Second is null. This method does not print First.
    /// </summary>
    private void PrintPairNode(PairNode node)
    {
      if (node.Second != null)
      {
        NewLine();
        KeywordSpace(StringResolver.GetString(-322467334));
        PrintIdentifier(node.Second);
      }
    }

    /// <summary>
    /// Writes a resolved keyword, then branches on GetIndexType. Each branch writes LowBoundary and
    /// HighBoundary as names around one shared resolved keyword, and only the standard and unique
    /// path adds key columns and trailing clauses. Spatial, Columnstore and Xml print shorter
    /// forms.
    /// </summary>
    private void PrintCreateIndex(IndexDefinition3 createIndexStmt)
    {
      KeywordSpace(StringResolver.GetString(-322467290));

      switch (createIndexStmt.GetIndexType())
      {
        case Base.IndexType.Standard:
        case Base.IndexType.Unique:
        {
          // Unique adds an extra keyword first. GetIsUnique then chooses, on its own, between the
          // two keywords that the constraint printers choose between by clustered type.
          if (createIndexStmt.GetIndexType() == Base.IndexType.Unique)
          {
            KeywordSpace(StringResolver.GetString(-322476234));
          }

          KeywordSpace(createIndexStmt.GetIsUnique() ? StringResolver.GetString(-322480054) : StringResolver.GetString(-322476213));
          KeywordSpace(StringResolver.GetString(-322480042));
          WriteMultiPartNameWithSpace(createIndexStmt.LowBoundary);
          KeywordSpace(StringResolver.GetString(-322467334));
          WriteMultiPartName(createIndexStmt.HighBoundary);
          PrintCommaSeparatedList<ConstraintEntry>(createIndexStmt.KeyColumns, WriteAliasedExpression, true);

          // The optional clauses follow in a fixed order: included columns, PartitionSchemeRef,
          // index options, FilterPredicate, then TableName with DataSpace. Each is skipped when
          // its list is empty or its value is null.
          if (createIndexStmt.IncludeColumns.Any)
          {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322596796));
            PrintCommaSeparatedList<SimpleName>(createIndexStmt.IncludeColumns, PrintIdentifier, true);
          }

          if (createIndexStmt.PartitionSchemeRef != null)
          {
            NewLine();
            PrintCheckConstraintBody(createIndexStmt.PartitionSchemeRef);
          }

          if (createIndexStmt.IndexOptions.Any)
          {
            BeginIndentedBlock();
            KeywordSpace(StringResolver.GetString(-322467341));
            PrintCommaSeparatedList<IndexDefinition>(createIndexStmt.IndexOptions, PrintIndexOption, true);
            DecreaseLevel();
          }

          if (createIndexStmt.FilterPredicate != null)
          {
            BeginIndentedBlock();
            KeywordSpace(StringResolver.GetString(-322467334));
            PrintIdentifier(createIndexStmt.FilterPredicate);
            DecreaseLevel();
          }

          // DataSpace is printed in parentheses whenever TableName is set, so both are expected
          // together.
          if (createIndexStmt.TableName != null)
          {
            BeginIndentedBlock();
            KeywordSpace(StringResolver.GetString(-322467334));
            PrintIdentifierSpace(createIndexStmt.TableName);
            PrintOpenParen();
            PrintIdentifier(createIndexStmt.DataSpace);
            PrintCloseParen();
            DecreaseLevel();
          }
        }
        break;
        case Base.IndexType.Spatial:
        {
          // The spatial form prints Filegroup in parentheses and has no key columns or options.
          KeywordSpace(StringResolver.GetString(-322596746));
          WriteMultiPartNameWithSpace(createIndexStmt.LowBoundary);
          KeywordSpace(StringResolver.GetString(-322467334));
          WriteMultiPartName(createIndexStmt.HighBoundary);
          PrintOpenParen();
          PrintIdentifier(createIndexStmt.Filegroup);
          PrintCloseParen();
        }
        break;
        case Base.IndexType.Columnstore:
        {
          KeywordSpace(StringResolver.GetString(-322568379));
          WriteMultiPartNameWithSpace(createIndexStmt.LowBoundary);
          KeywordSpace(StringResolver.GetString(-322467334));
          WriteMultiPartName(createIndexStmt.HighBoundary);
        }
        break;
        case Base.IndexType.Xml:
        {
          // GetIsClustered adds a leading keyword. FileStreamOn is printed in parentheses, and
          // SampleCount and the index options each start a new line when present.
          if (createIndexStmt.GetIsClustered())
          {
            KeywordSpace(StringResolver.GetString(-322596766));
          }

          KeywordSpace(StringResolver.GetString(-322595948));
          WriteMultiPartNameWithSpace(createIndexStmt.LowBoundary);
          KeywordSpace(StringResolver.GetString(-322467334));
          WriteMultiPartName(createIndexStmt.HighBoundary);
          PrintOpenParen();
          PrintIdentifier(createIndexStmt.FileStreamOn);
          PrintCloseParen();

          if (createIndexStmt.SampleCount != null)
          {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322595964));
            WriteMultiPartName(createIndexStmt.SampleCount);
          }

          if (createIndexStmt.IndexOptions.Any)
          {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322467341));
            PrintCommaSeparatedList<IndexDefinition>(createIndexStmt.IndexOptions, PrintIndexOption, true);
          }
        }
        break;
        // Any other index type, such as Clustered, leaves only the first keyword written.
        default:
          break;
      }
    }

    /// <summary>
    /// Writes two keywords and the Block name, then one of two layouts. When GetIsCalledOnNullInput
    /// is set, it prints the parameters in nested blocks and a closing keyword chosen by
    /// GetIsForReplication, then returns. In that case ExecuteClauses, OutParameters and Value are
    /// not printed. Otherwise parameters, execute clauses, out-parameters and Value follow in that
    /// order, each only when present.
    /// </summary>
    private void PrintProcedureDefinition(ProcedureDefinition2 procedure)
    {
      KeywordSpace(StringResolver.GetString(-322467290));
      KeywordSpace(StringResolver.GetString(-322466830));
      WriteMultiPartName(procedure.Block);

      if (procedure.GetIsCalledOnNullInput())
      {
        // In this layout the keyword and both blocks are written even when Parameters is empty.
        BeginIndentedBlock();
        Keyword(StringResolver.GetString(-322467334));
        BeginIndentedBlock();
        if (procedure.Parameters.Any)
        {
          foreach (SizeOptionsNode parameter in procedure.Parameters)
          {
            PrintSizeOptions(parameter);
            EndStatementLine();
            NewLine();
          }
          TrimPosition();
        }
        EndIndentedBlock();
        KeywordSpace(StringResolver.GetString(-322467031));
        Keyword(procedure.GetIsForReplication() ? StringResolver.GetString(-322595933) : StringResolver.GetString(-322595922));
        return;
      }

      if (procedure.Parameters.Any)
      {
        BeginIndentedBlock();
        Keyword(StringResolver.GetString(-322467334));
        BeginIndentedBlock();
        foreach (SizeOptionsNode parameter in procedure.Parameters)
        {
          PrintSizeOptions(parameter);
          EndStatementLine();
          NewLine();
        }
        TrimPosition();

        // Execute clauses are reached only when Parameters is non-empty, so a procedure with
        // clauses but no parameters prints none of them. A comma and a line break separate the
        // last parameter from the first clause.
        if (procedure.ExecuteClauses.Any)
        {
          Comma();
          NewLine();
          foreach (ClauseListNode3 clause in procedure.ExecuteClauses)
          {
            KeywordSpace(StringResolver.GetString(-322595896));
            PrintIdentifier(clause.TableSource);
            // Each clause prints its TableSource, an extra keyword when GetIsDistinctClause is
            // set, and its own indented groups of size options.
            if (clause.GetIsDistinctClause())
            {
              Space();
              Keyword(StringResolver.GetString(-322476199));
            }
            BeginIndentedBlock();
            foreach (SizeOptionsNode item in clause.Clauses)
            {
              PrintSizeOptions(item);
              EndStatementLine();
              NewLine();
            }
            TrimPosition();
            EndIndentedBlock();
          }
        }
        EndIndentedBlock();
      }

      // Out-parameters start on a new line after two keywords, with each group followed by the
      // same line ending the parameters use.
      if (procedure.OutParameters.Any)
      {
        NewLine();
        KeywordSpace(StringResolver.GetString(-322561972));
        KeywordSpace(StringResolver.GetString(-322467334));
        foreach (SizeOptionsNode parameter in procedure.OutParameters)
        {
          PrintSizeOptions(parameter);
          EndStatementLine();
          NewLine();
        }
        TrimPosition();
      }

      // Value goes last, on its own line after a keyword.
      if (procedure.Value != null)
      {
        NewLine();
        KeywordSpace(StringResolver.GetString(-322479418));
        PrintIdentifier(procedure.Value);
      }
    }

    /// <summary>
    /// Prints one parenthesized group of keyword-equals-value pairs, one per line. FifthPart comes
    /// first when set, then FirstPart, which is always printed, then SecondPart, ThirdPart and
    /// FourthPart when set. SecondPart and ThirdPart both take the unit from GetSizeUnit, so they
    /// show the same unit. For example, with only FirstPart and SecondPart set and a unit of MB,
    /// the output is the FirstPart pair, a comma and a new line, then the SecondPart pair followed
    /// by the keyword PrintSizeUnit writes for MB.
    /// </summary>
    private void PrintSizeOptions(SizeOptionsNode options)
    {
      PrintOpenParen();
      if (options.FifthPart != null)
      {
        Keyword(StringResolver.GetString(-322471092));
        Eq();
        PrintNode(options.FifthPart);
        Comma();
        NewLine();
      }

      Keyword(StringResolver.GetString(-322595848));
      Eq();
      PrintNode(options.FirstPart);

      if (options.SecondPart != null)
      {
        Comma();
        NewLine();
        Keyword(StringResolver.GetString(-322595861));
        Eq();
        PrintNode(options.SecondPart);
        var unit = options.GetSizeUnit();
        if (unit.HasValue)
        {
          Space();
          PrintSizeUnit(unit.Value);
        }
      }

      var thirdPart = options.ThirdPart;
      if (thirdPart != null)
      {
        Comma();
        NewLine();
        Keyword(StringResolver.GetString(-322596066));
        Eq();
        // When GetClustered is set, a fixed keyword replaces ThirdPart's value and no unit is
        // printed.
        if (options.GetClustered())
        {
          Space();
          Keyword(StringResolver.GetString(-322596080));
        }
        else
        {
          PrintNode(thirdPart);
          var unit = options.GetSizeUnit();
          if (unit.HasValue)
          {
            Space();
            PrintSizeUnit(unit.Value);
          }
        }
      }

      if (options.FourthPart != null)
      {
        Comma();
        NewLine();
        Keyword(StringResolver.GetString(-322596096));
        Eq();
        PrintNode(options.FourthPart);
        // With GetAscending true, a keyword follows with no space. Otherwise the unit from
        // GetThirdSizeUnit follows when it has a value, and the plain number stands alone when not.
        if (options.GetAscending())
        {
          Keyword(StringResolver.GetString(-322481550));
        }
        else
        {
          var thirdUnit = options.GetThirdSizeUnit();
          if (thirdUnit.HasValue)
          {
            Space();
            PrintSizeUnit(thirdUnit.Value);
          }
        }
      }

      PrintCloseParen();
    }

    /// <summary>
    /// Maps kB, MB, GB and TB to resolved keywords. Any other unit throws
    /// ArgumentOutOfRangeException with a resolved parameter name.
    /// </summary>
    private void PrintSizeUnit(Base.SizeUnit unit)
    {
      switch (unit)
      {
        case Base.SizeUnit.kB:
          Keyword(StringResolver.GetString(-322596047));
          break;
        case Base.SizeUnit.MB:
          Keyword(StringResolver.GetString(-322596058));
          break;
        case Base.SizeUnit.GB:
          Keyword(StringResolver.GetString(-322596001));
          break;
        case Base.SizeUnit.TB:
          Keyword(StringResolver.GetString(-322596012));
          break;
        default:
          throw new System.ArgumentOutOfRangeException(StringResolver.GetString(-322596019));
      }
    }

    internal override void PrintColumnConstraint(ColumnConstraintNode constraint)
    {
      // The cast means constraint nodes other than ColumnDefinition2 throw InvalidCastException.
      // An optional constraint name is printed first, then the kind, then a tail that only primary
      // and unique keys get.
      var cDef = (ColumnDefinition2)constraint;

      if (cDef.Expression != null)
      {
        TrimWhiteSpace();
        Space();
        KeywordSpace(StringResolver.GetString(-322476261));

        WriteMultiPartName(cDef.Expression);
      }

      TrimWhiteSpace();
      Space();

      var v = cDef.GetConstraintType();
      switch (v)
      {
        case Base.ColumnConstraintType.PrimaryKey:
        {
          KeywordSpace(StringResolver.GetString(-322476280));
          // Clustered chooses the first keyword of the pair, and every other KeyClusteredType
          // value chooses the second.
          Keyword(cDef.GetKeyClusteredType() == Base.KeyClusteredType.Clustered ? StringResolver.GetString(-322480054) : StringResolver.GetString(-322476213));
        }
        break;
        case Base.ColumnConstraintType.UniqueKey:
        {
          KeywordSpace(StringResolver.GetString(-322476234));
          Keyword(cDef.GetKeyClusteredType() == Base.KeyClusteredType.Clustered ? StringResolver.GetString(-322480054) : StringResolver.GetString(-322476213));
        }
        break;
        case Base.ColumnConstraintType.Nullability:
        {
          // A nullable column prints an extra keyword before the final one, and a non-nullable
          // column prints only the final keyword.
          if (cDef.GetNullable())
          {
            KeywordSpace(StringResolver.GetString(-322471111));
          }

          Keyword(StringResolver.GetString(-322465068));
        }
        break;
        case Base.ColumnConstraintType.ForeignKey:
        {
          // ForeignKey passes Identity, Check passes DataType to PrintFilegroupOption, and Default
          // passes Reference. These members are what each kind prints from.
          PrintForeignKeyConstraint(cDef.Identity);
        }
        break;
        case Base.ColumnConstraintType.Check:
        {
          PrintFilegroupOption(cDef.DataType);
        }
        break;
        case Base.ColumnConstraintType.Default:
        {
          PrintDefaultConstraint(cDef.Reference);
        }
        break;

        // An unknown kind throws after the name has been written and before any tail is printed.
        default:
          throw new System.ArgumentOutOfRangeException();
      }

      // The second switch reads the kind again. Kinds other than primary and unique keys end here
      // with no tail.
      v = cDef.GetConstraintType();
      switch (v)
      {
        case Base.ColumnConstraintType.UniqueKey:
        case Base.ColumnConstraintType.PrimaryKey:
        {
          if (cDef.Constraints.Any)
          {
            PrintCommaSeparatedList<ConstraintEntry>(cDef.Constraints, WriteAliasedExpression, true);
          }

          // Check is written as a keyword, a second keyword, an equals sign and the node, the same
          // shape PrintTableConstraint uses for Alias.
          if (cDef.Check != null)
          {
            TrimWhiteSpace();
            Space();
            KeywordSpace(StringResolver.GetString(-322467341));
            Keyword(StringResolver.GetString(-322595972));
            Eq();
            PrintNode(cDef.Check);
          }

          // Each option is followed by ListCommaSpace, and TrimPosition runs before the closing
          // parenthesis.
          if (cDef.Options.Any)
          {
            TrimWhiteSpace();
            Space();
            KeywordSpace(StringResolver.GetString(-322467341));
            PrintOpenParen();
            foreach (IndexDefinition option in cDef.Options)
            {
              PrintIndexOption(option);
              ListCommaSpace();
            }
            TrimPosition();
            PrintCloseParen();
          }

          // ComputedExpression and DefaultValue each start a new line with the same keyword.
          // DefaultValue also prints ComputedValue in parentheses, the same shape as the TableName
          // and DataSpace clause of an index.
          if (cDef.ComputedExpression != null)
          {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322467334));
            PrintIdentifier(cDef.ComputedExpression);
          }

          if (cDef.DefaultValue != null)
          {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322467334));
            PrintIdentifierSpace(cDef.DefaultValue);
            PrintOpenParen();
            PrintIdentifier(cDef.ComputedValue);
            PrintCloseParen();
          }
        }
        break;
      }
    }

    /// <summary>
    /// Writes two keywords and the column name, and stops there when Definition is null. Otherwise
    /// it adds a keyword and the data type. Only when GetNullable has a value does it add a spaced
    /// keyword: true and false choose different keywords, and null adds nothing.
    /// </summary>
    private void PrintAlterColumn(AlterColumnStatement alterColumn)
    {
      KeywordSpace(StringResolver.GetString(-322467290));
      KeywordSpace(StringResolver.GetString(-322481855));
      PrintNode(alterColumn.NameNode);

      if (alterColumn.Definition == null)
      {
        return;
      }

      Space();
      KeywordSpace(StringResolver.GetString(-322466470));

      PrintDataTypeDefinition(alterColumn.Definition);
      var nullable = alterColumn.GetNullable();
      if (nullable.HasValue)
      {
        if (nullable.Value)
        {
          KeywordSpaceBoth(StringResolver.GetString(-322479383));
        }
        else
        {
          KeywordSpaceBoth(StringResolver.GetString(-322465068));
        }
      }
    }

    /// <summary>
    /// Prints a table-level constraint: an optional name set off by spacing, then the kind, then
    /// the column list, Alias, Items and Options tails. Unlike PrintColumnConstraint, these tails
    /// run for every kind, ForeignKey and Check included. An unknown kind throws before any tail is
    /// written.
    /// </summary>
    internal void PrintTableConstraint(ProcedureStatement constraint)
    {
      if (constraint.Expression != null)
      {
        SpaceOrNewLine();
        KeywordSpace(StringResolver.GetString(-322476261));
        WriteMultiPartName(constraint.Expression);
        TrimWhiteSpace();
        SpaceOrNewLine();
      }

      switch (constraint.GetConstraintType())
      {
        case Base.TableConstraintType.PrimaryKey:
        {
          KeywordSpace(StringResolver.GetString(-322596766));
          KeywordSpace(StringResolver.GetString(-322479606));
          // GetUnique, not a clustered type, chooses between the two keywords here.
          Keyword(constraint.GetUnique() ? StringResolver.GetString(-322480054) : StringResolver.GetString(-322476213));
        }
        break;
        case Base.TableConstraintType.UniqueKey:
        {
          KeywordSpace(StringResolver.GetString(-322476234));
          Keyword(constraint.GetUnique() ? StringResolver.GetString(-322480054) : StringResolver.GetString(-322476213));
        }
        break;
        case Base.TableConstraintType.ForeignKey:
        {
          PrintForeignKeyConstraint(constraint.Arguments);
        }
        break;
        case Base.TableConstraintType.Check:
        {
          PrintFilegroupOption(constraint.Name);
        }
        break;
        default:
          throw new System.ArgumentOutOfRangeException();
      }

      if (constraint.Columns.Any)
      {
        PrintCommaSeparatedList<ConstraintEntry>(constraint.Columns, WriteAliasedExpression, true);
      }

      if (constraint.Alias != null)
      {
        TrimWhiteSpace();
        Space();
        KeywordSpace(StringResolver.GetString(-322467341));
        Keyword(StringResolver.GetString(-322595972));
        Eq();
        // Alias is written as a numeric value after the equals sign.
        WriteNumericValue(constraint.Alias);
      }

      if (constraint.Items.Any)
      {
        TrimWhiteSpace();
        Space();
        KeywordSpace(StringResolver.GetString(-322467341));
        PrintOpenParen();
        if (constraint.Items.Any)
        {
          foreach (IndexDefinition option in constraint.Items)
          {
            PrintIndexOption(option);
            ListCommaSpace();
          }
          TrimPosition();
        }
        PrintCloseParen();
      }

      // Options goes through PrintPairNode, so only its Second part is printed, after two line
      // breaks when set.
      if (constraint.Options != null)
      {
        NewLine();
        PrintPairNode(constraint.Options);
      }
    }

    /// <summary>
    /// Prints an index declared inside a table: an optional keyword and IdentifierName, then key
    /// columns for the clustered, nonclustered, spatial, standard and unique types, or included
    /// columns for the two columnstore types. Any other type prints only the name part.
    /// </summary>
    private void PrintTableIndex(TableIndexDefinition p)
    {
      if (p.IdentifierName != null)
      {
        KeywordSpace(StringResolver.GetString(-322480042));
        WriteMultiPartName(p.IdentifierName);

        Space();
      }

      switch (p.GetIndexType())
      {
        case Base.IndexType.Clustered:
        case Base.IndexType.NonClustered:
        case Base.IndexType.Spatial:
        case Base.IndexType.Standard:
        case Base.IndexType.Unique:
        {
          PrintCommaSeparatedList<ConstraintEntry>(p.KeyColumns, WriteAliasedExpression, true);
        }
        break;
        case Base.IndexType.Columnstore:
        case Base.IndexType.NonClusteredColumnstore:
        {
          PrintCommaSeparatedList<SimpleName>(p.IncludeColumns, PrintIdentifier, true);
        }
        break;
      }
    }

    /// <summary>
    /// Writes the function keyword for its kind, the Percentile in parentheses, a keyword with
    /// spaces on both sides, then Order in parentheses through PrintTableVariableDeclaration with
    /// true. A kind other than the two handled prints no function keyword but still prints the
    /// rest.
    /// </summary>
    private void PrintApproxPercentileFunction(ApproxPercentileFunction target)
    {
      switch (target.GetKind())
      {
        case ApproxPercentileFunctionType.ApproxPercentileCont:
        {
          Keyword(StringResolver.GetString(-322572437));
        }
        break;
        case ApproxPercentileFunctionType.ApproxPercentileDisc:
        {
          Keyword(StringResolver.GetString(-322572660));
        }
        break;
      }

      PrintOpenParen();

      PrintNode(target.Percentile);

      PrintCloseParen();

      KeywordSpaceBoth(StringResolver.GetString(-322481178));

      PrintOpenParen();
      PrintTableVariableDeclaration(target.Order, true);

      PrintCloseParen();
    }

    internal static string StatementToString(Base.Ast.Statement stmt)
    {
      // Uses a new printer for each call, so no builder text or indent level carries over between
      // calls. The result is read from Builder, while ScriptStatements uses ToString.
      var fStrOut = new StringOutput();

      fStrOut.PrintStatement(stmt);
      return fStrOut.Builder.ToString();
    }

    public static string ScriptStatements(System.Collections.Generic.IEnumerable<IStatement> targetStatements)
    {
      var objStrOut = new StringOutput();
      // Cast throws InvalidCastException during enumeration inside Script for any statement that
      // is not an AstNode.
      objStrOut.Script(targetStatements.Cast<AstNode>());
      return objStrOut.ToString();
    }

    /// <summary>
    /// Carries includeHeader and the owning printer so that IsPrintableItem and PrintItem can be
    /// passed as delegates. Both check DefaultValue, then Name, then Options under the same
    /// conditions, so every item PrintItem receives prints something.
    /// </summary>
    private sealed class ListItemPrinter
    {
      public bool includeHeader;
      public StringOutput owner;

      internal bool IsPrintableItem(TableColumnDefinition item)
      {
        // With includeHeader false, an item that has only Options is filtered out. With true, it
        // is kept and printed as a table constraint.
        return item.DefaultValue != null || item.Name != null || (item.Options != null && includeHeader);
      }

      internal void PrintItem(TableColumnDefinition item)
      {
        // When several members are set, only the first in the order DefaultValue, Name, Options is
        // printed.
        if (item.DefaultValue != null)
        {
          owner.PrintColumnDefinition(item.DefaultValue, includeHeader);
          return;
        }

        if (item.Name != null)
        {
          owner.PrintTableIndex(item.Name);
          return;
        }

        if (item.Options != null && includeHeader)
        {
          owner.PrintTableConstraint((ProcedureStatement)item.Options);
        }
      }
    }
  }
}
