/*
 * Models an INSERT statement, inheriting common-table-expression support from WithCteStatement.
 * Type chooses the data source: a VALUES clause, a SELECT, default values or a SET form, with
 * optional target columns, hints, OUTPUT or RETURNING clauses, partition, multi-table insert and
 * conflict handling alongside. Node-valued properties are linked to this node when assigned, while
 * Type, Top, Overriding, OverridingScope and OnConflict are stored as plain values. EnumerateRows
 * turns a VALUES insert into evaluated rows, and AcceptChildren walks the linked children for
 * visitors.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public class Insert : WithCteStatement
    {
        public Insert(TextRange textRange) : base(textRange)
        { }

        private ReturningClause _returning;

        [Child]
        public ReturningClause Returning
        {
            get => _returning;
            init
            {
                _returning = value;
                value?.SetParentNode(this);
            }
        }

        private FullName _tableName;

        [Child]
        public FullName TableName
        {
            get => _tableName;
            init
            {
                _tableName = value;
                value?.SetParentNode(this);
            }
        }

        private Identifier _alias;

        [Child]
        public Identifier Alias
        {
            get => _alias;
            init
            {
                _alias = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// Chooses the branch in EnumerateRows; any value other than Values, Select, Default and
        /// Set makes enumeration throw.
        /// </summary>
        private readonly InsertType _type;

        public InsertType Type
        {
            get => _type;
            init
            {
                _type = value;
            }
        }

        private Select _select;

        [Child]
        public Select Select
        {
            get => _select;
            init
            {
                _select = value;
                value?.SetParentNode(this);
            }
        }

        private FullName[] _columns;

        [Child]
        public FullName[] Columns
        {
            get => _columns;
            init
            {
                _columns = value;
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        item?.SetParentNode(this);
                    }
                }
            }
        }

        private TableHintLimited[] _hints;

        [Child]
        public TableHintLimited[] Hints
        {
            get => _hints;
            init
            {
                _hints = value;
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        item?.SetParentNode(this);
                    }
                }
            }
        }

        private OutputClause _output;

        [Child]
        public OutputClause Output
        {
            get => _output;
            init
            {
                _output = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// Top is not marked as a child and is not linked by this class, so a visitor walking the
        /// tree never reaches it through this node.
        /// </summary>
        private readonly Top _top;

        public Top Top
        {
            get => _top;
            init
            {
                _top = value;
            }
        }

        private OptionClause _option;

        [Child]
        public OptionClause Option
        {
            get => _option;
            init
            {
                _option = value;
                value?.SetParentNode(this);
            }
        }

        private ProcedureCall _execute;

        [Child]
        public ProcedureCall Execute
        {
            get => _execute;
            init
            {
                _execute = value;
                value?.SetParentNode(this);
            }
        }

        private ValuesClause _values;

        [Child]
        public ValuesClause Values
        {
            get => _values;
            init
            {
                _values = value;
                value?.SetParentNode(this);
            }
        }

        private Identifier _partition;

        [Child]
        public Identifier Partition
        {
            get => _partition;
            init
            {
                _partition = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// Overriding and OverridingScope are plain values; neither is visited.
        /// </summary>
        private readonly Boolean _overriding;

        public Boolean Overriding
        {
            get => _overriding;
            init
            {
                _overriding = value;
            }
        }

        private readonly OverridingScopeType _overridingScope;

        public OverridingScopeType OverridingScope
        {
            get => _overridingScope;
            init
            {
                _overridingScope = value;
            }
        }

        /// <summary>
        /// OnConflict is likewise a plain value that AcceptChildren does not visit.
        /// </summary>
        private readonly OnConflict _onConflict;

        public OnConflict OnConflict
        {
            get => _onConflict;
            init
            {
                _onConflict = value;
            }
        }

        private MultiTableInsert _multiTableInsert;

        [Child]
        public MultiTableInsert MultiTableInsert
        {
            get => _multiTableInsert;
            init
            {
                _multiTableInsert = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// A lazy iterator: nothing, not even the range check, runs until the caller starts
        /// enumerating, so an unknown Type throws ArgumentOutOfRangeException on the first MoveNext
        /// rather than on the call.
        /// </summary>
        internal IEnumerable<Object[]> EnumerateRows()
        {
            switch (Type)
            {
                case InsertType.Values:
                {
                    // Assumes Values is set whenever Type is Values. Each item yields one array
                    // with its value expressions evaluated in order; for VALUES (1, 2), (3, 4)
                    // built from integer literals, IntegerLiteral.Evaluate returns Int64, so the
                    // rows are {1L, 2L} then {3L, 4L}.
                    var values = Values.Items;
                    foreach (var i in values)
                    {
                        // ToArray forces the whole row to be evaluated before it is yielded, so
                        // any error from Evaluate surfaces while that row is produced.
                        yield return i.ValueExpressions.Select(a => a.Evaluate()).ToArray();
                    }
                    break;
                }
                // These forms carry no literal rows and yield exactly one empty array, so callers
                // see one row for them rather than zero.
                case InsertType.Query:
                case InsertType.DefaultValues:
                case InsertType.Set:
                    yield return Array.Empty<Object>();
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
        public override String NodeName => "INSERT";

        /// <summary>
        /// Scalar children are visited first and Columns and Hints last, so the visit order differs
        /// from the declaration order: a visitor sees the table name and the SELECT before the
        /// column list.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Returning != null)
            {
                visitor.Visit(Returning);
            }
            if (TableName != null)
            {
                visitor.Visit(TableName);
            }
            if (Alias != null)
            {
                visitor.Visit(Alias);
            }
            if (Select != null)
            {
                visitor.Visit(Select);
            }
            if (Output != null)
            {
                visitor.Visit(Output);
            }
            if (Option != null)
            {
                visitor.Visit(Option);
            }
            if (Execute != null)
            {
                visitor.Visit(Execute);
            }
            if (Values != null)
            {
                visitor.Visit(Values);
            }
            if (Partition != null)
            {
                visitor.Visit(Partition);
            }
            if (MultiTableInsert != null)
            {
                visitor.Visit(MultiTableInsert);
            }

            if (Columns != null)
            {
                foreach (var columns in Columns)
                {
                    if (columns != null)
                    {
                        visitor.Visit(columns);
                    }
                }
            }

            if (Hints != null)
            {
                foreach (var hints in Hints)
                {
                    if (hints != null)
                    {
                        visitor.Visit(hints);
                    }
                }
            }

            // Runs after every INSERT part, so whatever WithCteStatement visits comes last.
            base.AcceptChildren(ref visitor);
        }
    }
}
