/*
 * Represents a labelable for loop with a required Iterator, an optional end label and a required
 * array of body statements, all parented to this node when assigned. IsIterationOverBulkException
 * inspects the iterator's range to recognize one particular loop shape. AcceptChildren visits the
 * iterator, then the end label, then each body statement in order.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class ForLoopStatement : LabelableStatement
    {
        private Iterator iterator;
        private Identifier endLabel;
        private Statement[] statements;

        public ForLoopStatement(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Iterator Iterator
        {
            get => iterator;
            set
            {
                iterator = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Identifier EndLabel
        {
            get => endLabel;
            set
            {
                endLabel = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Statement[] Statements
        {
            get => statements;
            set
            {
                statements = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        /// <summary>
        /// Returns true only when the iterator's sequence is an IterationSequence whose range is an
        /// IterationRange ending in an ImplicitCursorAttribute with BulkExceptionsMember equal to
        /// Count. Any other shape, or a null anywhere along that chain, fails a pattern and yields
        /// false; for example, a range ending in an IntegerLiteral returns false.
        /// </summary>
        public bool IsIterationOverBulkException()
        {
            if (this.Iterator is Iterator iterator && iterator.Sequence is IterationSequence sequence && sequence.Range is IterationRange range)
                if (range.End is ImplicitCursorAttribute attribute && attribute.BulkExceptionsMember == BulkExceptionsType.Count)
                    return true;

            return false;
        }

        public override string NodeName => "ForLoopStatement";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Iterator != null)
                visitor.Visit(Iterator);

            if (EndLabel != null)
                visitor.Visit(EndLabel);

            if (Statements != null)
                foreach (var item in Statements)
                    if (item != null)
                        visitor.Visit(item);

            base.AcceptChildren(ref visitor);
        }
    }
}
