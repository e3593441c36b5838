/*
 * Holds one common table expression: a name, an optional column list, a defining statement and
 * optional SEARCH and CYCLE clauses. Every child is attached through an init accessor that sets
 * this node as its parent, so those links are fixed once the node is built. AcceptChildren visits
 * the name, statement, search and cycle clauses, then the column identifiers, and finally hands
 * off to the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast {

    public sealed class Cte : AstNode {

        private bool _recursive;
        private Identifier _name;
        private Statement _statement;
        private Identifier[] _columns;
        private SearchClause _search;
        private CycleClause _cycle;

        public Cte(TextRange textRange) : base(textRange) {
        }

        [Child]
        public Identifier Name {
            get {
                return _name;
            }
            init {
                _name = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Statement Statement {
            get {
                return _statement;
            }
            init {
                _statement = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// A null array and null entries are both allowed; each non-null identifier is parented on
        /// its own.
        /// </summary>
        [Child]
        public Identifier[] Columns {
            get {
                return _columns;
            }
            init {
                _columns = value;
                if (value != null) {
                    foreach (Identifier i in value) { i?.SetParentNode(this); }
                }
            }
        }

        [Child]
        public SearchClause Search {
            get {
                return _search;
            }
            init {
                _search = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public CycleClause Cycle {
            get {
                return _cycle;
            }
            init {
                _cycle = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// Unlike the other members this has a plain setter, so the flag can be changed after
        /// construction, when the init-only children are already fixed.
        /// </summary>
        public bool Recursive {
            get {
                return _recursive;
            }
            set {
                _recursive = value;
            }
        }

        public override string NodeName => nameof(Cte);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (Name != null) { visitor.Visit(Name); }
            if (Statement != null) { visitor.Visit(Statement); }
            if (Search != null) { visitor.Visit(Search); }
            if (Cycle != null) { visitor.Visit(Cycle); }

            // Columns are walked after Search and Cycle rather than next to Name, and null entries
            // are skipped.
            if (Columns != null) {
                foreach (Identifier c in Columns) {
                    if (c != null) { visitor.Visit(c); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
