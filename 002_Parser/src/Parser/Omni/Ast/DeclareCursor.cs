/*
 * Declares a named cursor over a subquery, with an optional updatability clause and parameter
 * list. Name, Query and Updatability are set at init and parented to this node. AcceptChildren
 * visits them in that order, then each non-null parameter, then the base children.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DeclareCursor : ItemDeclaration
    {
        /// <summary>
        /// Defaults to an empty array, so a cursor declared without parameters has no parameters
        /// instead of a null list.
        /// </summary>
        private readonly CursorParameterDeclaration[] _parameters = Array.Empty<CursorParameterDeclaration>();
        private Identifier _name;
        private Subquery _query;
        private UpdatabilityClause _updatability;

        public DeclareCursor(TextRange textRange) : base(textRange)
        {
        }
        
        [Child] public Identifier Name { get => _name; init {
            _name = value;
            value?.SetParentNode(this);
        }
         }
        [Child] public Subquery Query { get => _query; init {
            _query = value;
            value?.SetParentNode(this);
        }
         }
         [Child] public UpdatabilityClause Updatability { get => _updatability; init {
            _updatability = value;
            value?.SetParentNode(this);
        }
         }
        /// <summary>
        /// The init accessor stores the array as given and does not parent its items. An explicit
        /// null is still possible, which is why AcceptChildren checks for it.
        /// </summary>
        public CursorParameterDeclaration[] Parameters { get => _parameters; init => _parameters = value; }

        public override string NodeName => "DeclareCursor";
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null)
            {
                visitor.Visit(Name);
            }
            if (Query != null)
            {
                visitor.Visit(Query);
            }
            if (Updatability != null)
            {
                visitor.Visit(Updatability);
            }
            if (Parameters != null)
            {
                foreach (var item in Parameters)
                {
                    if (item != null)
                    {
                        visitor.Visit(item);
                    }
                }
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
