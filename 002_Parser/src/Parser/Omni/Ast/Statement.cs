/*
 * Base for statement nodes: it carries a binding Scope that can be set once through AttachScope,
 * which throws on a second attempt, and it locates a statement within its parent's statement
 * array.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;

namespace Parser.Omni.Ast
{
    public abstract class Statement : AstNode
    {
        protected Statement(TextRange textRange) : base(textRange)
        {
        }

        public Scope Scope { get; private set; }

        private void SetScope(Scope value)
        {
            Scope = value;
        }

        /// <summary>
        /// Returns the stored scope so a caller can attach it and keep using it in one expression.
        /// </summary>
        internal Scope AttachScope(Scope scope)
        {
            if (Scope != null)
            {
                throw new Exception("Cannot redifine scope");
            }

            SetScope(scope);
            return scope;
        }

        public static int GetIndexOfInParent(Statement statement)
        {
            if (statement != null)
            {
                var parent = statement.ParentNode;

                // Only these parent kinds are searched. Any other parent, a null statement or a
                // statement absent from the array yields -1, while the third statement of a Block
                // yields 2.
                int index = (parent switch
                {
                    Block block => Array.IndexOf(block.Statements, statement),
                    CursorForLoopStatement cursorForLoop => Array.IndexOf(cursorForLoop.Statements, statement),
                    ForLoopStatement forLoop => Array.IndexOf(forLoop.Statements, statement),
                    Loop loop => Array.IndexOf(loop.Statements, statement),
                    SimpleCaseWhenThen simpleCaseWhenThen => Array.IndexOf(simpleCaseWhenThen.Statements, statement),
                    _ => -1
                });

                return index;
            }

            return -1;
        }
    }
}
