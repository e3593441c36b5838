/*
 * Models a CREATE TABLE statement: the table name, the distribution, index, storage and location
 * options, a WITH list, a collation select, and the table items, each either a column definition
 * or a table constraint. The node also serves as a table descriptor. ToDdlNoConstraints prints the
 * statement, ConstraintsToAlterTables scripts each key constraint as its own ALTER TABLE statement
 * paired with its kind, and GetMetadata turns the key constraints into TableDescriptor records.
 * Both extraction methods walk TableItems in order, so their output follows the source order of
 * the columns and constraints.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Meta;
using Meta.Model;
using Meta.Seeder;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Synapse;
using StringOutput = Parser.TSQL.Synapse.StringOutput;
using Util;

internal sealed class CreateTableStatement6 : Parser.TSQL.Base.Ast.Statement, ICreateTable, IObjectDeclaration, IStatement, ITableDescriptor
{
   /// <summary>
   /// Plain value kept outside the tree, read and written through the Get/Set pair below; it is
   /// never visited.
   /// </summary>
   private CreateTableType _type;
   private OwnedList<TableItem>? _tableItems;
   private FullyQualifiedNameNode? _tableName;
   private SimpleName? _distributionOption;
   private SimpleName? _indexOption;
   private SimpleName? _storageOption;
   private SimpleName? _locationOption;
   private ListNode2? _withClause;
   private SelectStatement? _collationOption;

   public CreateTableStatement6(TextRange range) : base(range)
   {
   }

   public IFullName DeclaredName => TableName;
   public MetadataObjectType ObjectType => MetadataObjectType.Table;
   /// <summary>
   /// Reads through DeclaredName, which is the TableName property, so this needs a table name to be
   /// set; with a null name, reading Info throws a NullReferenceException.
   /// </summary>
   public ContextInfo Info => DeclaredName.Info;


   internal CreateTableType GetCreateTableType() => _type;
   internal void SetCreateTableType(CreateTableType a) => _type = a;


   [Child]
   internal FullyQualifiedNameNode? TableName
   {
      get => _tableName;
      set
      {
         _tableName = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName? DistributionOption
   {
      get => _distributionOption;
      set
      {
         _distributionOption = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName? IndexOption
   {
      get => _indexOption;
      set
      {
         _indexOption = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName? StorageOption
   {
      get => _storageOption;
      set
      {
         _storageOption = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName? LocationOption
   {
      get => _locationOption;
      set
      {
         _locationOption = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal ListNode2? WithClause
   {
      get => _withClause;
      set
      {
         _withClause = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SelectStatement? CollationOption
   {
      get => _collationOption;
      set
      {
         _collationOption = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OwnedList<TableItem> TableItems
   {
      // Created on first read, so the property never returns null and items added through it are
      // owned by this statement.
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _tableItems ??= new OwnedList<TableItem>(this);
   }


   /// <summary>
   /// Keeps only items of the ColumnDefinition kind and takes each one's DefaultValue node as the
   /// column definition; the query is lazy and re-runs over the current items on every enumeration.
   /// </summary>
   internal IEnumerable<ColumnDefinitionNode2> Columns => TableItems.Where(p => p.GetItemType() == TableItemType.ColumnDefinition)
                                                                   .Select(a => a.DefaultValue)!;
   /// <summary>
   /// Compares names case-insensitively and returns the first match in declaration order; First
   /// throws InvalidOperationException when no column has that name, so callers must know that the
   /// column exists.
   /// </summary>
   internal ColumnDefinitionNode2 FindColumn(string name) => Columns.First(c => c.Name.Name.EqInsensitive(name.AsSpan()));
   /// <summary>
   /// Takes a snapshot: later changes to TableItems do not change the returned array.
   /// </summary>
   internal ColumnDefinitionNode2[] ToColumnArray() => Columns.ToArray();
   /// <summary>
   /// The table counts as temporary when the object name from GetObjectName4 starts with '#', e.g.
   /// #orders gives true and orders gives false.
   /// </summary>
   internal bool IsTemporary() => TableName.GetObjectName4().StartsWith('#');


   /// <summary>
   /// Builds a <i> create table</i> statement suitable to create a mock
   ///  object using the result of <see cref="ConstraintsToAlterTables"/> to alter the table.
   /// </summary>
   public string ToDdlNoConstraints()
   {
      // Each call renders this node with PrintRuleBody into a fresh StringOutput, so repeated
      // calls return independent strings.
      var output = new StringOutput();
      output.PrintRuleBody(this);
      return output.ToString();
   }

   /// <summary>
   /// Walks the table items in order and scripts each key constraint found on a column or at table
   /// level as a one-constraint ALTER TABLE statement on TableName, returning the script text with
   /// its constraint kind. Other constraint kinds produce nothing.
   /// </summary>
   public IReadOnlyList<ValueTuple<string, ConstraintType>> ConstraintsToAlterTables()
   {
      // TableItems is never null once read, so this pattern only catches an empty list and returns
      // an empty result without allocating one.
      if (TableItems is not { Count: > 0 })
         return [];

      var res = new List<(string, ConstraintType)>();

      foreach (var item in TableItems)
      {
         switch (item.GetItemType())
         {
            case TableItemType.ColumnDefinition:
               var column = item.DefaultValue;

               if (column is not null)
               {
                  // A column can carry several constraints, and each matching one becomes a
                  // separate script entry.
                  foreach (var constraint in column.Options)
                  {
                     switch (constraint.GetConstraintType())
                     {
                        case ColumnConstraintType.UniqueKey or ColumnConstraintType.PrimaryKey:

                           // Scripts a constraint on this column alone: its name comes from the
                           // constraint's optional name expression, no referenced table is given,
                           // and the single constraint entry names the column.
                           var ddl = StringOutput.ScriptStatements([
                              AlterTableStatement3.Create(TableName, [
                                 ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(constraint.GetConstraintType() == ColumnConstraintType.PrimaryKey
                                                                                                           ? AlterTableConstraintType.PrimaryKey
                                                                                                           : AlterTableConstraintType.Unique,
                                                                                                        constraint.Expression?.ObjectIdentifier, null, true),
                                                                  [ConstraintEntry.Create(FullyQualifiedNameNode.CreateFromObject(column.Name.Name), false)],
                                                                  [],
                                                                  [])
                              ], AlterTableType.Constraint)]);

                           var ktype = constraint.GetConstraintType() == ColumnConstraintType.PrimaryKey
                                          ? ConstraintType.PrimaryKey
                                          : ConstraintType.Unique;

                           res.Add((ddl, ktype));

                           break;
                     }
                  }
               }

               break;

            case TableItemType.Constraint:

               // Table-level constraint nodes sit in the item's Options; a null there makes the
               // pattern check below false, so the item is skipped.
               var tableConstraint = item.Options;

               // The pattern both rules out null and keeps only the three key kinds, so check or
               // default table constraints add nothing to the result.
               if (tableConstraint?.GetConstraintType() is TableConstraintType.ForeignKey or
                                                            TableConstraintType.PrimaryKey or
                                                            TableConstraintType.UniqueKey)
               {
                  switch (tableConstraint.GetConstraintType())
                  {
                     // A foreign key needs the OptionedNode view, whose SecondOption supplies the
                     // referenced table, the local columns and the referenced columns; a foreign
                     // key node of another runtime type matches no case and is skipped.
                     case TableConstraintType.ForeignKey when tableConstraint is OptionedNode foreignKey:


                        var ddl    = StringOutput.ScriptStatements([
                                        AlterTableStatement3.Create(TableName, [
                                           ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.ForeignKey,
                                                                                                                  foreignKey.Expression?.ObjectIdentifier,
                                                                                                                  foreignKey.SecondOption.ReferencedTable,
                                                                                                                  true),
                                                                            [],
                                                                            foreignKey.SecondOption.Columns,
                                                                            foreignKey.SecondOption.ReferencedColumns)
                                        ], AlterTableType.Constraint)]);
                        var ktype  = ConstraintType.ForeignKey;

                        res.Add((ddl, ktype));

                        break;

                     case TableConstraintType.PrimaryKey:

                        // Reuses the ddl and ktype variables declared in the foreign key section,
                        // because all sections of a switch share one scope; the primary key takes
                        // its column list straight from the constraint and references no other
                        // table.
                        ddl    = StringOutput.ScriptStatements([
                                    AlterTableStatement3.Create(TableName, [
                                       ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.PrimaryKey,
                                                                                                              tableConstraint.Expression?.ObjectIdentifier,
                                                                                                              null,
                                                                                                              true),
                                                                        tableConstraint.Columns,
                                                                        [],
                                                                        [])
                                    ], AlterTableType.Constraint)]);
                        ktype  = ConstraintType.PrimaryKey;

                        res.Add((ddl, ktype));

                        break;

                     case TableConstraintType.UniqueKey:

                        // Same shape as the primary key case with a different constraint kind; a
                        // table with PRIMARY KEY (a) and UNIQUE (b) therefore yields two scripts,
                        // in source order.
                        ddl    = StringOutput.ScriptStatements([
                                    AlterTableStatement3.Create(TableName, [
                                       ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.Unique,
                                                                                                              tableConstraint.Expression?.ObjectIdentifier,
                                                                                                              null,
                                                                                                              true),
                                                                        tableConstraint.Columns,
                                                                        [],
                                                                        [])
                                    ], AlterTableType.Constraint)]);
                        ktype  = ConstraintType.Unique;

                        res.Add((ddl, ktype));

                        break;
                  }
               }

               break;
         }
      }

      return res;
   }

   /// <summary>
   /// Produces one TableDescriptor per matched key constraint, in item order, using the same item
   /// walk as ConstraintsToAlterTables; table-level foreign keys match no case in this method and
   /// add no descriptor.
   /// </summary>
   public IReadOnlyList<TableDescriptor> GetMetadata()
   {
      // An empty item list returns an empty result at once, and the list is not allocated here.
      if (TableItems is not { Count: > 0 })
         return [];

      var res = new List<TableDescriptor>();

      foreach (var item in TableItems)
      {
         switch (item.GetItemType())
         {
            case TableItemType.ColumnDefinition:
               var column = item.DefaultValue;

               if (column is not null)
               {
                  foreach (var constraint in column.Options)
                  {
                     switch (constraint.GetConstraintType())
                     {
                        case ColumnConstraintType.UniqueKey or ColumnConstraintType.PrimaryKey:

                           // A column-level constraint describes just that column: for id INT
                           // PRIMARY KEY the result holds a one-item PrimaryKeyColumns list with
                           // id's qualified name, Type PrimaryKey and empty foreign key and
                           // referenced lists.
                           var descriptor = new TableDescriptor
                           {
                              ForeignKeyColumns  = [],
                              ReferencedColumns  = [],
                              ReferencedTable    = null,
                              PrimaryKeyColumns  = constraint.GetConstraintType()  != ColumnConstraintType.PrimaryKey ? [] : [column.Name.FullName2.AsQualified()],
                              UniqueColumns      = constraint.GetConstraintType()  != ColumnConstraintType.UniqueKey ? [] : [column.Name.FullName2.AsQualified()],
                              Type               = constraint.GetConstraintType() switch
                                                      {
                                                         ColumnConstraintType.ForeignKey => ConstraintType.ForeignKey,
                                                         ColumnConstraintType.PrimaryKey => ConstraintType.PrimaryKey,
                                                         _                               => ConstraintType.Unique
                                                      },
                           };

                           res.Add(descriptor);

                           break;
                     }
                  }
               }

               break;

            case TableItemType.Constraint:

               var tableConstraint = item.Options;

               if (tableConstraint?.GetConstraintType() is TableConstraintType.ForeignKey or
                                                            TableConstraintType.PrimaryKey or
                                                            TableConstraintType.UniqueKey)
               {
                  switch (tableConstraint.GetConstraintType())
                  {
                     case TableConstraintType.PrimaryKey:

                        // Collects the qualified names of all listed columns in order, so PRIMARY
                        // KEY (a, b) gives a two-item PrimaryKeyColumns array.
                        var descriptor = new TableDescriptor
                        {
                           ForeignKeyColumns  = [],
                           ReferencedColumns  = [],
                           ReferencedTable    = null,
                           PrimaryKeyColumns  = tableConstraint.Columns.Select(p => p.Constraint.FullName2.AsQualified()).ToArray(),
                           UniqueColumns      = [],
                           Type               = ConstraintType.PrimaryKey
                        };

                        res.Add(descriptor);

                        break;

                     case TableConstraintType.UniqueKey:

                        descriptor = new TableDescriptor
                        {
                           ForeignKeyColumns  = [],
                           ReferencedColumns  = [],
                           ReferencedTable    = null,
                           PrimaryKeyColumns  = [],
                           UniqueColumns      = tableConstraint.Columns.Select(p => p.Constraint.FullName2.AsQualified()).ToArray(),
                           Type               = ConstraintType.Unique
                        };

                        res.Add(descriptor);

                        break;
                  }
               }


               break;
         }
      }

      return res;
   }

   public override string NodeName => "Create Table";

   /// <summary>
   /// Visits the name, then each option that is set, then every non-null table item in order, and
   /// finally the base class's children.
   /// </summary>
   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (TableName is not null)
         visitor.Visit(TableName);

      if (DistributionOption is not null)
         visitor.Visit(DistributionOption);

      if (IndexOption is not null)
         visitor.Visit(IndexOption);

      if (StorageOption is not null)
         visitor.Visit(StorageOption);

      if (LocationOption is not null)
         visitor.Visit(LocationOption);

      if (WithClause is not null)
         visitor.Visit(WithClause);

      if (CollationOption is not null)
         visitor.Visit(CollationOption);

      if (TableItems is not null)
         foreach (var a in TableItems)
            if (a is not null)
               visitor.Visit(a);

      base.AcceptChildren(ref visitor);
   }
}
