/*
 * Describes an INSTEAD OF trigger on a DML operation: the object it fires on, the operations it
 * replaces, an optional nested table column, referencing, edition and ordering clauses, the
 * trigger body and a FOR EACH ROW flag. Node properties are set once through init accessors that
 * link the value to this node; ForEachRow is a plain flag and is never visited. AcceptChildren
 * reports single children first and the operation list last, so visitors see the body before the
 * object name and the operations.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public class InsteadOfDmlTrigger : AstNode
    {
        public InsteadOfDmlTrigger(TextRange textRange) : base(textRange)
        { }

        private FullName _nestedTableColumn;

        [Child]
        public FullName NestedTableColumn
        {
            get => _nestedTableColumn;
            init
            {
                _nestedTableColumn = value;
                value?.SetParentNode(this);
            }
        }

        private ReferencingClause _referencingClause;

        [Child]
        public ReferencingClause ReferencingClause
        {
            get => _referencingClause;
            init
            {
                _referencingClause = value;
                value?.SetParentNode(this);
            }
        }

        private TriggerEditionClause _triggerEditionClause;

        [Child]
        public TriggerEditionClause TriggerEditionClause
        {
            get => _triggerEditionClause;
            init
            {
                _triggerEditionClause = value;
                value?.SetParentNode(this);
            }
        }

        private TriggerOrderingClause _triggerOrderingClause;

        [Child]
        public TriggerOrderingClause TriggerOrderingClause
        {
            get => _triggerOrderingClause;
            init
            {
                _triggerOrderingClause = value;
                value?.SetParentNode(this);
            }
        }

        private TriggerBody _triggerBody;

        [Child]
        public TriggerBody TriggerBody
        {
            get => _triggerBody;
            init
            {
                _triggerBody = value;
                value?.SetParentNode(this);
            }
        }

        private FullName _onObject;

        [Child]
        public FullName OnObject
        {
            get => _onObject;
            init
            {
                _onObject = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// The backing field _forEachRow is declared further down, after NodeName; field position
        /// does not matter in C#, and the readonly field may be written because this is an init
        /// accessor.
        /// </summary>
        public Boolean ForEachRow
        {
            get => _forEachRow;
            init
            {
                _forEachRow = value;
            }
        }

        /// <summary>
        /// Each InsteadOfOperation carries only an operation type and has no children of its own,
        /// so visiting this list reaches leaves only.
        /// </summary>
        private InsteadOfOperation[] _insteadOfOperations;

        [Child]
        public InsteadOfOperation[] InsteadOfOperations
        {
            get => _insteadOfOperations;
            init
            {
                _insteadOfOperations = value;
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        item?.SetParentNode(this);
                    }
                }
            }
        }

        public override String NodeName => "Instead of DML trigger";
        private readonly Boolean _forEachRow;

        /// <summary>
        /// Order is nested table column, referencing, edition, ordering, body, object, then
        /// operations; changing it changes what order-sensitive visitors observe.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (NestedTableColumn != null)
            {
                visitor.Visit(NestedTableColumn);
            }
            if (ReferencingClause != null)
            {
                visitor.Visit(ReferencingClause);
            }
            if (TriggerEditionClause != null)
            {
                visitor.Visit(TriggerEditionClause);
            }
            if (TriggerOrderingClause != null)
            {
                visitor.Visit(TriggerOrderingClause);
            }
            if (TriggerBody != null)
            {
                visitor.Visit(TriggerBody);
            }
            if (OnObject != null)
            {
                visitor.Visit(OnObject);
            }
            if (InsteadOfOperations != null)
            {
                foreach (var child in InsteadOfOperations)
                {
                    if (child != null)
                    {
                        visitor.Visit(child);
                    }
                }
            }

            // The base class runs after every trigger part.
            base.AcceptChildren(ref visitor);
        }
    }
}
